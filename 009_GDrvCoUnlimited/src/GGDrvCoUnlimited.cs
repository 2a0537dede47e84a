/*
 * Drives a card and ticket coder through the co460 device object. It connects over USB with
 * retries, reads which modules are fitted and pushes the barcode configuration. It then serves
 * printing, cancelling, permission reading, recycling, monetic, rental and firmware-update
 * requests. Each request handler first runs GetStatus, which reconnects through ConnectCo460 when
 * needed and checks the readers the printer type requires. Printing follows one order: GetTicket
 * feeds a card through the paper-source manager, keycards are optionally encoded through BLLCo460
 * and GKDEncode, PreparePrint starts the download, EditFields draws text, barcodes and pictures,
 * and PrintCard writes the card. Results go back into the GRequest status and counters.
 */
using System;
using System.IO;
using System.Text;
using System.Data;
using System.Diagnostics;
using System.Threading;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using GDevice;
using GBasic;
using GData;
using TorvoZo.Devices;
using TorvoZo.Communications;
using static TorvoZo.Devices.Co460;
using GSDControl;
using GSDKeyD;
using GKDLibCS;
using GBasicCS;

using GDeclaration = GDevice.GDeclaration;
using Directory = System.IO.Directory;
using TraceLevel = GBasicCS.TraceLevel;


namespace GDrvCoUnlimited
{
	/// <summary>
	/// Summary description for GGDrvCoUnlimited.
	/// </summary>
	public class GGDrvCoUnlimited : GPrinterDriver, IFirmwareUpdatable, IPrinterMonetic, IPrinterReadPermission, IPrinterRecycle, IPrinterRental
	{
		#region Constants

		/// <summary>
		/// Highest dot coordinates on the two device axes. At 12 dots per millimetre they give 640
		/// and 1024 dots, about 53 mm by 85 mm. Field positions are mirrored against XMAX when they
		/// are mapped onto the device.
		/// </summary>
		private const int XMAX = 639;
		private const int YMAX = 1023;

		/// <summary>
		/// The text renderer gets YMAX before XMAX, the reverse of the order used when pixels are
		/// sent. EditTextField then turns its output a quarter onto the device axes.
		/// </summary>
		private PrintContext _printContext = new PrintContext(GGDrvCoUnlimited.YMAX, GGDrvCoUnlimited.XMAX, GGDrvCoUnlimited.PTS_PER_MM);

		/// <summary>
		/// Millimetre positions and sizes from fields and parameters are multiplied by this factor.
		/// For example, a YPos of 10 mm becomes 120 dots.
		/// </summary>
		internal const int PTS_PER_MM = 12;

		#endregion

		#region Fields

		/// <summary>
		/// Kept from Init and passed to the keycard encoder on each CodeKeycard call.
		/// </summary>
		private bool _bBatch;
		/// <summary>
		/// Rebuilt on every full connect in ConnectCo460 and null before the first one. GetTicket,
		/// PreparePrint and PrintCard all go through it, so they need a successful GetStatus first.
		/// </summary>
		private PaperSourceMgr _paperSourceMgr;
		/// <summary>
		/// Replaced by LoadConfig after Init and after an accepted configuration dialog.
		/// SendConfiguration and CodeKeycard read it.
		/// </summary>
		private GParam Param;						//Parametres de config
        /// <summary>
        /// Edit_ clears this and its companion for each card. EditAccessControlBarCode then fills
        /// both, so AccessControlBarCode fields in EditFields reuse the values computed for the
        /// current card only.
        /// </summary>
        private string _saveAccessControlBarcodeData;
	    private string _saveAccessControlHumanReadableBC;

		/// <summary>
		/// Module bits read from the coder after connecting. Null while disconnected or
		/// reconnecting, which makes every IsPresent check return false.
		/// </summary>
		private Utilisation _coInfo;						// Infos sur l'imprimante (format des papiers, option carte sans contact
        /// <summary>
        /// Component details from the coder, used only when building the version string.
        /// </summary>
        private Collection<ComponentInfo> _utilisationInfo;

		/// <summary>
		/// Null after DisconnectCo460 and before the first ConnectCoder. ConnectCoder replaces it
		/// whenever the current device is not alive.
		/// </summary>
		internal TorvoZo.Devices.Co460 co460;

		/// <summary>
		/// Set by FindConfig to either the season-specific ini or the legacy ini. LoadConfig reads
		/// it, so FindConfig must run first.
		/// </summary>
		internal GConfig _config;

	    #endregion

		#region Properties

		internal bool IsCo460Alive()
		{
            // A null device counts as not alive, so callers can test this before any connection
            // exists.
            return this.co460 != null && this.co460.IsAlive();
		}

	    internal bool IsBarCodeReaderPresent
	    {
            get { return IsPresent(UtilisationBits.BarCodeReader); }
	    }

        /// <summary>
        /// True only when every bit in the argument is set. Passing ChipReader | MagneticCodeReader
        /// therefore requires both readers.
        /// </summary>
        internal bool IsPresent(UtilisationBits bit)
        {
            if (this._coInfo == null)
                return false;
            return ((_coInfo.Bits & bit) == bit);
        }

        /// <summary>
        /// Compares only the bits under the mask, so absent modules can be required too. With bit
        /// ChipReader and mask ChipReader | MagneticCodeReader, the result is true only when a chip
        /// reader is fitted and no magnetic reader is.
        /// </summary>
        internal bool IsPresent(UtilisationBits bit, UtilisationBits mask)
        {
            if (this._coInfo == null)
                return false;
            return ((_coInfo.Bits & mask) == bit);
        }

        /// <summary>
        /// True when either the separate or the integrated BLL module bit is set. InitCoder uses it
        /// to decide whether to enable chips and send authorizations.
        /// </summary>
        internal bool IsCoderBLL
        {
            get 
            {
                if (this._coInfo == null)
                    return false;
                return this.IsPresent(UtilisationBits.BLL) || this.IsPresent(UtilisationBits.BLL_Integrated);
            }
        }

        #endregion

		#region Constructor-Destructor

		/// <summary>
		/// Constructeur
		/// </summary>
		/// <param name="printer"></param>
		public GGDrvCoUnlimited(GPrinter printer) 
			: base(printer)
		{
		}
		#endregion

		#region Init/Close

		// ----------------------------- Init -----------------------------
		/// <summary>
		/// Initialisation du driver d'imprimante.
		/// Reference sur le device CO.
		/// </summary>
		/// <param name="bBatch">Indique si on est en mode batch</param>
		/// <returns>retourne true si on ne peux pas aller dans le mode souhaite</returns>
		public override bool Init(bool bBatch, ref string errorMsg)
		{
			// The device, control and key-data layers are initialised in order, and the method
			// stops at the first one that fails. errorMsg is set only when the message database
			// cannot be opened.
			_bBatch = bBatch;

			if (!GGlobal.GDev.Init())
                return false;

			if (!GGlobal.GGSDC.Init())
				return false;

			if (!GGlobal.GSDKD.Init())
				return false;

			// Must run before LoadConfig, which reads the _config it creates.
			FindConfig();

			if (!GGlobal.MMessage.Init(Path.Combine(GGlobal.GB.G7Path, "Message\\GMGDrvCoUnlimited.mdb")))
			{
				errorMsg = GGBasic.MessageForInit(GGBasic.EInitMessages.DriverMessagesAccessError);
				return false;
			}

			LoadConfig();

			return true;
		}

		/// <summary>
		/// Load the param
		/// </summary>
		private void FindConfig()
		{
			// Picks the ini for the active season when there is one. On the first use in a season,
			// the legacy ini is copied into the season folder if it exists; otherwise a fresh ini
			// is written with default parameters.
			string localPathIni = Path.Combine(GGlobal.GB.GLocalPath, "LocalIni");
			string legacyGDrvCOUnlimitedPath = Path.Combine(localPathIni, "GDrvCOUnlimited.ini");
			if (GGlobal.GB.ActiveSeasonCode != "")
			{
				string localPathInSeason = Path.Combine(localPathIni, GGlobal.GB.ActiveSeasonCode);
				// CreateDirectory does nothing when the folder already exists, so this step can
				// run every time.
				Directory.CreateDirectory(localPathInSeason);

				string seasonGDrvCOUnlimitedPath = Path.Combine(localPathInSeason, "GDrvCOUnlimited.ini");
				bool needDefaultConfig = false;
				if (!File.Exists(seasonGDrvCOUnlimitedPath))
				{
					if (File.Exists(legacyGDrvCOUnlimitedPath))
						File.Copy(legacyGDrvCOUnlimitedPath, seasonGDrvCOUnlimitedPath);
					else
						needDefaultConfig = true;
				}
				// The config object is opened before the defaults are saved so that param.Save has
				// a target. Only a season with neither a season ini nor a legacy ini gets
				// defaults.
				this._config = new GConfig(seasonGDrvCOUnlimitedPath, true);
				if (needDefaultConfig)
				{
					GParam param = new GParam();
					param.Save(_config);
				}
			}
			else
				this._config = new GConfig(legacyGDrvCOUnlimitedPath, true);
		}

		/// <summary>
		/// Load the param
		/// </summary>
		private void LoadConfig()
		{
			Param = new GParam(_config);
		}

		#endregion

		/// <summary>
		/// Does nothing when a live device already exists. Otherwise it builds a new USB
		/// communication stack and device object, then tries to connect.
		/// </summary>
		internal void ConnectCoder(int maxTry)
		{
			if (this.IsCo460Alive())
				return;

			string portName = null;
			try
			{
				// Drops the first four characters of Printer.Param, the length of "usb,", without
				// checking the prefix. For example, "usb,PORT" gives "PORT". A null or shorter
				// parameter throws inside the try and leaves portName null.
				portName = Printer.Param.Substring("usb,".Length);
			}
			catch
			{ }

			CommunicationConfigCollection cfg = new CommunicationConfigCollection();
			// With no port name, the USB configuration is built without one. Otherwise it is built
			// for the named port. The device protocol entry is added after it in both cases.
			if (String.IsNullOrEmpty(portName))
				cfg.Add(new UsbCommunicationConfig());
			else
				cfg.Add(new UsbCommunicationConfig(portName));
			cfg.Add(new TorvoZoUsbDeviceProtocolConfig(16, 1));

			Communication communication = CommunicationFactory.CreateCommunicationStack(cfg);
			this.co460 = new TorvoZo.Devices.Co460(communication);

			// Tries to connect up to maxTry times, sleeping 500 ms between failures, and rethrows
			// the last exception. With maxTry 3 that is at most three attempts and one second of
			// waiting. A maxTry of 0 or less still makes one attempt before throwing.
			for (int i = 0; ; i++)
				try
				{
					this.co460.Connect();
					break;
				}
				catch (Exception ex)
				{
					GGlobal.Trace(TraceLevel.Error, "Connect Error {0}/{1}: {2}", i + 1, maxTry, ex.Message);

					if (i + 1 >= maxTry)
						throw;
						
					Thread.Sleep(500);
				}
		}

        /// <summary>
        /// Static, so it is shared by every instance of this driver. DisconnectCo460 clears it, as
        /// does any reconnect.
        /// </summary>
        private static bool _isConnectedAndConfigured = false;

		/// <summary>
		/// Connecte l'imprimante et si elle est toujours alive ne fait pas l'initialisation
		/// </summary>
		/// <returns>retourne DevStatusAndInfo</returns>
		internal DevStatusAndInfo ConnectCo460(int maxTry)
		{
            // Fast path: once connected and configured, a live device needs no new connection or
            // initialisation.
            if (_isConnectedAndConfigured && this.IsCo460Alive())
                return new DevStatusAndInfo(GDeclaration.ERequestStatus.DriverReady);

            // Cleared before reconnecting so that a failure below leaves the driver unconfigured,
            // with no module bits.
            _isConnectedAndConfigured = false;
            _coInfo = null;

            try
            {
                this.ConnectCoder(maxTry);
            }
            catch (Exception ex)
            {
                GGlobal.Trace(TraceLevel.Severe, "Connect Error: " + ex.ToString());
                // A connect failure reports DisconnectedPrinter, while a failure in InitCoder
                // reports DisabledPrinter. This lets callers tell an absent coder from one that
                // answered but could not be set up.
                return new DevStatusAndInfo(GDeclaration.ERequestStatus.DisconnectedPrinter, ex.Message);
            }

            try
            {
                this.InitCoder();
            }
            catch (Exception ex)
            {
                GGlobal.Trace(TraceLevel.Severe, "Init Error: " + ex.ToString());
                return new DevStatusAndInfo(GDeclaration.ERequestStatus.DisabledPrinter, ex.Message);
            }

            _isConnectedAndConfigured = true;

			// The paper-source manager is recreated after each full connect and gets the printer's
			// cut setting as a flag.
			this._paperSourceMgr = new PaperSourceMgr(this, this.Printer.cut != 1);

			GGlobal.Trace(TraceLevel.Info, GetVersionString());
			return new DevStatusAndInfo(GDeclaration.ERequestStatus.DriverReady);
		}

        internal void RescanUtilisation()
        {
            // Asks the device to rescan its modules, then reloads the bits and component details
            // that IsPresent and GetVersionString read.
            this.co460.RescanUtilisation();
            this._coInfo = co460.GetUtilisation();
            this._utilisationInfo = co460.GetUtilisationInfo();

			GGlobal.Trace(TraceLevel.Info, GetVersionString());
        }

		/// <summary>
		/// Post initialisation of the coder, get values of inserted modules and send configuration
		/// </summary>
		private void InitCoder()
		{
            // The module bits must be loaded before SendConfiguration, because it checks for the
            // barcode reader through them.
            this._coInfo = this.co460.GetUtilisation();
            this._utilisationInfo = this.co460.GetUtilisationInfo();

			this.SendConfiguration(this.Param);

            if (this.IsCoderBLL)
                using (BLLCo460 bll = new BLLCo460(this.co460))
                {
                    // The BLL wrapper is created and then, after a 100 ms pause, the chips are
                    // enabled and all authorizations are sent. The wrapper is disposed once these
                    // steps finish.
                    Thread.Sleep(100);
                    bll.EnableChips();
                    bll.SendAllAuthorizations();
                }
		}

		internal void SendConfiguration(GParam param)
		{
			// Coders without a barcode reader keep their configuration unchanged.
			if (!this.IsBarCodeReaderPresent)
				return;

			// Read, change and write back, so every configuration value except the barcode filter
			// stays as the coder reported it. The filter always records to data and adds infrared
			// reading only when the parameter asks for it.
			Configuration coderConfig = this.co460.GetConfiguration();
			coderConfig.BarcodeFilter = BarcodeFilter.RecordToDataFlag
				| (param.ReadInfraredBarCode ? BarcodeFilter.ReadCodeInfrared : 0);
			this.co460.SetConfiguration(coderConfig);
		}

		/// <summary>
		/// Destructor : close the dll
		/// </summary>
		public override void Dispose()
		{
			DisconnectCo460();
		}

		internal void DisconnectCo460()
		{
			// Errors from disconnecting or disposing are ignored. The fields are cleared anyway,
			// so the next GetStatus builds a new connection.
			if (this.co460 != null)
			{
				try
				{
					this.co460.Disconnect();
					this.co460.Dispose();
				}
				catch
				{ }
			}
			this.co460 = null;
			this._coInfo = null;
            _isConnectedAndConfigured = false;
		}

		/// <summary>
		/// Configuration et test driver imprimante
		/// </summary>
		public override bool ConfigureAndTest()
		{
			frmConfigAndTest F = new frmConfigAndTest(this);
			// Connects before the dialog opens so it finds a ready coder. After OK, the saved
			// parameters are reloaded and pushed to the coder if it is alive. A failure to push
			// them is only traced, and the method returns true either way.
			this.GetStatus();
			if (F.ShowDialog() == DialogResult.OK)
			{
				this.LoadConfig();
				if (this.IsCo460Alive())
					try
					{
						this.SendConfiguration(this.Param);
					}
					catch (Exception ex)
					{
						GGlobal.Trace(TraceLevel.Severe, "ConfigureAndTest SendConfiguration Error: " + ex.Message);
					}
			}

			return true;
		}

		#region IPrinter Members

		public override GDeclaration.ERequestStatus GetStatus()
		{
			// Up to three connection attempts. Any result other than DriverReady is returned
			// unchanged.
			DevStatusAndInfo diStatus = this.ConnectCo460(3);
			if (diStatus.Code != GDeclaration.ERequestStatus.DriverReady)
				return diStatus.Code;

			switch (Printer.PrinterTypeCode)
			{
				case GDeclaration.EPrinterType.CoderUnlimitedMaglineGhent:
					// The Magline Ghent type needs both the chip and the magnetic reader.
					if (this.IsPresent(UtilisationBits.ChipReader | UtilisationBits.MagneticCodeReader, UtilisationBits.ChipReader | UtilisationBits.MagneticCodeReader))
						return GDeclaration.ERequestStatus.DriverReady;
					return GDeclaration.ERequestStatus.DisableUnableRW;

				case GDeclaration.EPrinterType.CoderUnlimitedMasterGhent:
					// The Master Ghent type needs a chip reader and no magnetic reader, since the
					// mask covers both bits. Other printer types need no reader check.
					if (this.IsPresent(UtilisationBits.ChipReader, UtilisationBits.ChipReader | UtilisationBits.MagneticCodeReader))
						return GDeclaration.ERequestStatus.DriverReady;
					return GDeclaration.ERequestStatus.DisableUnableRW;
			}
			return GDeclaration.ERequestStatus.DriverReady;
		}

		#region Edit

		/// <summary>
		/// check if the printer is alive
		/// if not, memorize the status of request
		/// </summary>
		/// <param name="request"></param>
		/// <returns>false = printer not alive</returns>
		private bool CheckStatusUpdateRequest(GRequest request)
		{
			// Stores the status on the request and, when it is not ready, publishes it through
			// UpdateInProcess. Request handlers use this as their first step.
			request.Status = this.GetStatus();
			if (request.Status != GDeclaration.ERequestStatus.DriverReady)
			{
				request.UpdateInProcess();
				return false;
			}
			return true;
		}

		/// <summary>
		/// check if the printer is alive
		/// if not, no memorize the status of request
		/// </summary>
		/// <param name="request"></param>
		/// <returns>false = printer not alive</returns>
		private bool CheckStatusNoUpdateRequest(GRequest request)
		{
			// Same check as above but without publishing a failure. ReadPermission uses it.
			request.Status = this.GetStatus();
			if (request.Status != GDeclaration.ERequestStatus.DriverReady)
				return false;
			return true;
		}

		public override GDeclaration.ERequestStatus Edit(GRequest request, ref string StringToPrint)
		{
			// Once the printer is ready, Edit_ does the work and the resulting status is published
			// once.
			if (!this.CheckStatusUpdateRequest(request))
				return request.Status;
			this.Edit_(request);
			request.UpdateInProcess();
			return request.Status;
		}

		private bool IsCodingSucceeded(GRequest request)
		{
			// Coding counts as done when any ticket code received a permission UPID. An empty
			// collection gives false.
			foreach (GDevice.GRTicketCode t in request.RTicketsCodes)
			{
				if (!string.IsNullOrEmpty(t.PermissionUPID))
					return true;
				
			}
			return false;
		}

		/// <summary>
		/// Imprimer ticket ou carte
		/// On sort le nombre d'enregistrements demande
		/// </summary>
		private void Edit_(GRequest request)
		{
			PrintParameters prt = GetPrintParameters(request);

			request.Status = GDeclaration.ERequestStatus.PrintingInProcess;
			request.UpdateInProcess();

			#region get and update Ticket
			// Resumes after the cards already done. For example, with Quantity 3 and
			// NumberOfPrinted 1, the loop handles cards 2 and 3. NumberOfPrinted goes up once per
			// card: right after a successful coding, so a later print failure still counts the
			// encoded card, or at the end of the loop.
			for (int count = request.NumberOfPrinted + 1; count <= request.Quantity; count++)
			{
				bool bCodingSucceeded = false;

				Stopwatch sw = new Stopwatch();
				sw.Start();

				// A feed failure returns at once, keeping the status GetTicket set, so the final
				// DriverReady below is not reached.
				if (!this.GetTicket(request, request.BatchNumOrder, request.BatchQuantity, true))
					return;

				long t1GetTicket = sw.ElapsedMilliseconds;

				// codage keycard
				bool bAutoRecycle = false;
				// Specimen requests skip encoding and go straight to printing.
				if (request.IsKeyCard() && !request.IsSpecimen)
				{
					// When encoding fails, the card is ejected and no more cards are handled. The
					// status is whatever the encoder left.
					if (!CodeKeycard(request, out bAutoRecycle))
					{
						this.EjectTicket();
						break;
					}
					if (IsCodingSucceeded(request))
					{
						request.NumberOfPrinted++;
						bCodingSucceeded = true;
					}
				}

				long t2CodeKC = sw.ElapsedMilliseconds;

				// Jeton impression
				#region Jeton impression
				if (!request.IsKeycardExternal())
				{
					try
					{
						// Without metamorphosis, a thermo-rewrite card due for recycling is erased
						// first, with its transport ending at the source position.
						if (bAutoRecycle && !prt.UseMetamorphosis && prt.IsThermoRewrite)
							this.EraseTicketThermoRewrite(prt, TransportPosition.TransportSource);

						this.PreparePrint();

						#region Access Control

						// Cleared for each card so an AccessControlBarCode field never prints data
						// from a previous card.
						this._saveAccessControlBarcodeData = string.Empty;
					    this._saveAccessControlHumanReadableBC = string.Empty;
						// Only paper media get an access-control barcode. An error cleans the card
						// out of the transport and ends the loop.
						if (request.IsPaper() && !EditAccessControlBarCode(request))
						{
							this.EjectTicketCleanOut();
							break;
						} 
						#endregion

						EditFields(request);

						if (bAutoRecycle && prt.UseMetamorphosis)
						{
							// DrawPoint draws a zero-length line, so this marks the two extreme
							// device coordinates, (0,0) and (639,1023).
							DrawPoint(0, 0);
							DrawPoint(XMAX, YMAX);
						}

						this.PrintCard(prt);
					}
					catch (Exception ex)
					{
						GGlobal.Trace(TraceLevel.Severe, "Exception when printing - bCodingSucceeded is {0}", bCodingSucceeded);
						this.HandleException(request, ex);
						this.EjectTicketCleanOut();
						break;
					}
				}

				#endregion

				sw.Stop();
				long t3Total = sw.ElapsedMilliseconds;
				GGlobal.Trace(TraceLevel.Debug, "Printing Total:{0} - GetTicket:{1} CodeKC:{2}", t3Total, t1GetTicket, t2CodeKC);

				if (!bCodingSucceeded)
					request.NumberOfPrinted++;

			}//get ticket

			#endregion

			// The final status is set only when every requested card is done. Otherwise the error
			// status from the loop stands.
			if (request.NumberOfPrinted == request.Quantity)
			{
                if (request.IsKeycardExternal())
    				request.Status = GDeclaration.ERequestStatus.JobInProcess;
                else
                    request.Status = GDeclaration.ERequestStatus.DriverReady;
				request.StatusText = string.Empty;
			}
		}

		private void DrawPoint(int x, int y)
		{
			Point p = new Point(x, y);

			// A line whose two ends are the same point.
			co460.DrawLine(p, p);
		}

		/// <summary>
		/// On code le keycard (voir si c'est un keycardexterne appartient a GKDEncode)
		/// A travers GData on va chercher les infos pour ecrire correctement sur la carte
		/// </summary>
		private bool CodeKeycard(GRequest request, out bool bAutoRecycle)
		{
			// Auto-recycle comes from the parameters for the request's paper source. It is also
			// turned on when the encoder reports that an erase is needed and the support's medium
			// kind is thermo-rewrite. The out value is set even when the method returns false.
			bAutoRecycle = this.Param.IsAutoRecycle(request.PaperSource);
			using (BLLCo460 bll = new BLLCo460(this.co460))
			{
				EncodeKeycardResponseView kcresult = GKDEncode.ACEncodeKeycard(bll, request, bAutoRecycle,
					this.Param.DeleteExpiredLevels, request.IsKeycardExternal(), this._bBatch);
				
				if (kcresult.EraseTRWNeeded)
				{
					MediaKind kind = this.GetMediaKind(request.Support);
					if (kind != null && kind.IsThermoRewrite)
						bAutoRecycle = true;
				}
				
				if (!kcresult.Result)
					return false;

				// Customer personal data is written after the access encoding, with the same BLL
				// wrapper, and only when the request carries it.
				if (request.PersoClient != null)
				{
					if (!GKDEncode.WritePersoClient(bll, request, request.IsKeycardExternal()))
						return false;
				}
			
			}//using

			return true;
		}

		private void HandleException(GRequest request, Exception ex)
		{
			// The exception becomes a status code and text on the request, and the full exception
			// is traced.
			DevStatusAndInfo di = new DevStatusAndInfo(ex);
			request.Status = di.Code;
			request.StatusText = di.Info;
			GGlobal.Trace(TraceLevel.Severe, ex.ToString());
		}

		/// <summary>
		/// Ejecte une carte de la source en fonction de la demande (utilise la méthode read : le sasi est à part) on sort le nb d'enregistrement demandé
		/// </summary>
		private bool GetTicket(GRequest request)
		{
			// Single feed: batch position 1 of 1 and no leporello optimisation. Edit_ is the only
			// caller that passes real batch values.
			return this.GetTicket(request, 1, 1, false);
		}

		private bool GetTicket(GRequest request, int batchNumOrder, int batchQuantity, bool optimizeLeporello)
		{
			// Sources 1 (including the SASI variant) and 2 need their LCT module bit. A missing
			// module sets PaperSourceNotPresent and names the source in the status text. Other
			// sources are not checked here.
			switch (request.PaperSource)
			{
				case GDeclaration.EPaperSource.SourceMDP1:
				case GDeclaration.EPaperSource.SASIMDP1:
					if (!IsPresent(UtilisationBits.LCT1))
					{
                        request.Status = GDeclaration.ERequestStatus.PaperSourceNotPresent;
						request.StatusText = PrinterSource.Paper1.ToString();
						return false;
					}
					break;
				case GDeclaration.EPaperSource.SourceMDP2:
					if (!IsPresent(UtilisationBits.LCT2))
					{
                        request.Status = GDeclaration.ERequestStatus.PaperSourceNotPresent;
                        request.StatusText = PrinterSource.Paper2.ToString();
						return false;
					}
					break;
			}

			try
			{
				// Manager failures become the request status through HandleException, and the
				// caller gets false.
				this._paperSourceMgr.GetTicket(request.PaperSource, batchNumOrder, batchQuantity, optimizeLeporello);
			}
			catch (Exception ex)
			{
                this.HandleException(request, ex);
				return false;
			}

			return true;
		}

		/// <summary>
		/// Methode pour editer les fields (appelle les fonctions de l'interface cashdesk)
		/// </summary>
		/// <param name="request"></param>
		private void EditFields(GRequest request)
		{
			GRField field = new GRField();

			// Walks the fields with FindFirstField and FindNextField, which fill the same GRField
			// instance. Field types not listed below are skipped.
			bool bFirstOk = request.FindFirstField(ref field);

			while (bFirstOk)
			{
                switch (field.FieldType)
				{
					case GDeclaration.EFieldType.Text:
					case GDeclaration.EFieldType.TextRepeatable:
						EditTextField(field);
						break;
					case GDeclaration.EFieldType.BarCode:
						EditBarCodeField(field, field.Info, false);
						break;
					case GDeclaration.EFieldType.AccessControlBarCode:
						// The value comes from EditAccessControlBarCode for this card. When none
						// was made, the saved data is empty and EditBarCodeField prints nothing.
						field.Info = _saveAccessControlBarcodeData;
					    EditBarCodeField(field, _saveAccessControlHumanReadableBC, false);
						break;
					case GDeclaration.EFieldType.Date:
						// The current local time in the general "G" format of the current culture,
						// printed as text.
						field.Info = DateTime.Now.ToString("G");
						EditTextField(field);
						break;
					case GDeclaration.EFieldType.SerialNumber:
					case GDeclaration.EFieldType.SerialNumberColumn1:
					case GDeclaration.EFieldType.SerialNumberColumn2:
					case GDeclaration.EFieldType.SerialNumberColumn3:
					case GDeclaration.EFieldType.SerialNumberWithLuhn:
						EditSerialNumber(request, field);
						break;

					case GDeclaration.EFieldType.Picture:
						EditPictureField(field);
						break;
					case GDeclaration.EFieldType.Picture2:
						// Picture2 is optional and skipped when empty. Picture is always
						// attempted, but EditPictureField returns when the file is missing.
						if (field.Info != "")
							EditPictureField(field);
						break;
					case GDeclaration.EFieldType.UPID:
						EditUpidField(request, field);
						break;
				}
				bFirstOk = request.FindNextField(ref field);
			}

		}

	    private bool EditAccessControlBarCode(GRequest request)
        {
            // Without an active access-control module there is nothing to print, and the card
            // continues.
            if (GAccessControl.CurrentAccessControl == null)
                return true;

            CreateBarcodePermissionsView view = GAccessControl.CurrentAccessControl.CreateBarcodePermissions(request);
            switch (view.Status)
            {
                case CreateBarcodePermissionsStatusEnum.Error:
                    return false;
                case CreateBarcodePermissionsStatusEnum.NotUsed:
                    return true;
                default:
                    // The barcode is printed at once, always with its readable text. It is also
                    // kept so the request's AccessControlBarCode fields print the same data.
                    this._saveAccessControlBarcodeData = view.BarcodePrintData.Info;
	                this._saveAccessControlHumanReadableBC = view.HumanReadableInformation;
                    this.EditBarCodeField(view.BarcodePrintData, view.HumanReadableInformation, true);
                    return true;
            }
        }

		private void EditSerialNumber(GRequest request, GRField field)
		{
			// Specimens print the field's own text as the serial number. An empty field prints
			// nothing.
			if (request.IsSpecimen)
			{
				if (String.IsNullOrEmpty(field.Info))
					return;

				request.SerialNumber.Value = field.Info;
			}

			// When a paper request has no serial number yet, the request in process is polled
			// every 250 ms for up to 5 seconds. The first non-empty serial number found is copied
			// over.
			if (request.IsPaper() && String.IsNullOrEmpty(request.SerialNumber.Value))
			{
				DateTime dt = DateTime.Now;
				while (DateTime.Now.Subtract(dt).TotalMilliseconds < 5000)
				{
					GRequest r = new GRequest();
					if (GGlobal.GDev.FindRequestInProcess(ref request.CashDeskCode, ref request.Code, ref request.LocalPrinterCode, ref request.DistantPrinterCode, ref r))
					{
						if (!String.IsNullOrEmpty(r.SerialNumber.Value))
						{
							request.SerialNumber.Value = r.SerialNumber.Value;
							break;
						}
					}

					Thread.Sleep(250);
				}
			}

			// After Luhn formatting, three dash-separated parts "A-B-C" give "A" for column 1, "B"
			// for column 2 and "C" for column 3, and "A-B" with the WithLuhn type. Plain
			// SerialNumber keeps the whole string, and results that do not have exactly three
			// parts are left unchanged.
			field.Info = GGBasic.FormatSerialNumberWithLuhnKey(request.SerialNumber.Value, false);
		    string[] sn;
		    switch (field.FieldType)
			{
				case GDeclaration.EFieldType.SerialNumberColumn1:
					sn = field.Info.Split('-');
					if (sn.Length == 3)
						field.Info = sn[0];
					break;
				case GDeclaration.EFieldType.SerialNumberColumn3:
					sn = field.Info.Split('-');
					if (sn.Length == 3)
						field.Info = sn[2];
					break;
				case GDeclaration.EFieldType.SerialNumberColumn2:
					sn = field.Info.Split('-');
					if (sn.Length == 3)
						field.Info = sn[1];
					break;
				case GDeclaration.EFieldType.SerialNumberWithLuhn:
					sn = field.Info.Split('-');
					if (sn.Length == 3)
					    field.Info = sn[0] + "-" + sn[1];
					break;
			}

			EditTextField(field);
		}

		private void EditUpidField(GRequest request, GRField field)
		{
			// For specimens, the field text becomes the permission serial number of the first
			// ticket code, creating the collection or its first entry when missing. That entry is
			// addressed as [1] throughout this method.
			if (request.IsSpecimen)
			{
				if (String.IsNullOrEmpty(field.Info))
					return;

				if (request.RTicketsCodes == null)
					request.RTicketsCodes = new GCollectionGRTicketCode();

				if (request.RTicketsCodes.Count == 0)
					request.RTicketsCodes.Add(new GDevice.GRTicketCode());

				request.RTicketsCodes[1].PermissionSerialNumber = field.Info;
			}

			if (request.RTicketsCodes != null && request.RTicketsCodes.Count > 0)
			{
				// Same 5 second, 250 ms polling as EditSerialNumber, here waiting for the first
				// ticket code's permission serial number.
				if (request.IsPaper() && String.IsNullOrEmpty(request.RTicketsCodes[1].PermissionSerialNumber))
				{
					DateTime dt = DateTime.Now;
					while (DateTime.Now.Subtract(dt).TotalMilliseconds < 5000)
					{
						GRequest r = new GRequest();
						if (GGlobal.GDev.FindRequestInProcess(ref request.CashDeskCode, ref request.Code, ref request.LocalPrinterCode, ref request.DistantPrinterCode, ref r))
						{
							if (!String.IsNullOrEmpty(r.RTicketsCodes[1].PermissionSerialNumber))
							{
								request.RTicketsCodes[1].PermissionSerialNumber = r.RTicketsCodes[1].PermissionSerialNumber;
								break;
							}
						}

						Thread.Sleep(250);
					}
				}

				// Requests without any ticket code print nothing for this field.
				field.Info = request.RTicketsCodes[1].PermissionSerialNumber;
				EditTextField(field);
			}
		}

        private void EditTextField(GRField field)
        {
			// Empty text and a null render result both print nothing.
			if (string.IsNullOrEmpty(field.Info))
				return;

			PrintTextParam param = field.MakePrintTextParam();

			// The field location is shifted by the printer's dx and dy offsets before rendering.
			PrintTextAnswer answer = this._printContext.PrintText(field.Info, field.Location + new SizeF(Printer.dx, Printer.dy), param);
			if (answer == null)
				return;

			Bitmap bmp = answer.bmp;

	        // Rotation is shifted by 90 degrees before being mapped to a flip, the quarter turn of
	        // the page onto the device axes below, so a requested 0 turns the bitmap by 90 and a
	        // requested 270 leaves it unrotated. Values that are not multiples of 90 fall to the
	        // default and leave the bitmap as rendered.
	        switch ((answer.Rotation + 90) % 360)
	        {
				case 90:     bmp.RotateFlip(RotateFlipType.Rotate90FlipNone);  break;
	            case 180:    bmp.RotateFlip(RotateFlipType.Rotate180FlipNone); break;
	            case 270:    bmp.RotateFlip(RotateFlipType.Rotate270FlipNone); break;
	            default:                                     		            break;
	        }

			// Mirrors the rendered page Y onto device x and uses page X as device y. For example,
			// Location (120, 60) with a turned bitmap 200 wide gives x = 639 - 60 - 200 = 379 and
			// y = 120.
			int x = XMAX - answer.Location.Y - bmp.Width;
			int y = answer.Location.X;

			PrintPicture(x, y, bmp);

			// The bitmap is released only after PrintPicture has sent its pixels.
			answer.bmp.Dispose();
		}

		private void EditPictureField(GRField field)
		{
			string pathFileName = field.Info;
			// A name without a dot gets ".JPG", so "logo" is looked up as PRINT\PHOTO\logo.JPG
			// under the local path. A missing file prints nothing.
			if (pathFileName.IndexOf(".") < 0)
				pathFileName += ".JPG";

			pathFileName = Path.Combine(GGlobal.GB.GLocalPath, "PRINT\\PHOTO\\" + pathFileName);
			if (!File.Exists(pathFileName))
				return;

			int wImg, hImg;
			// Both field dimensions are needed for the field size to apply; otherwise the printer
			// type's default picture size is used. For example, a field of 20 by 30 mm becomes 240
			// by 360 dots.
			if (field.XDim != 0 && field.YDim != 0)
			{
				wImg = field.XDim * PTS_PER_MM;
				hImg = field.YDim * PTS_PER_MM;
			}
			else
			{
				wImg = Printer.PrinterType.PictureWidth;
				hImg = Printer.PrinterType.PictureHeight;
			}

			// As for text, the picture is turned a quarter more and sized on the device axes,
			// where the field's height is the width.
			int direction = (field.WritingDirection + 90) % 360;

			// The converted bitmap goes to a temporary file named after the field value. A
			// conversion failure is traced and returns before any temporary file is deleted.
			string tempPathFileName = Path.Combine(GGlobal.GB.FSystem.GetTempDir(), field.Info + ".BMP");
			if (!GGBasic.ConvertPicture(pathFileName, tempPathFileName, GBasic.GDeclaration.EPictureFormat.BMP24Bits, hImg, wImg, direction))
			{
				GGlobal.Trace(TraceLevel.Severe, "Error ConvertPicture <{0}> to {1} : {2}", pathFileName, tempPathFileName, GGlobal.GB.Error.ToString());
				return;
			}

			int x = (field.XPos + Printer.dx) * PTS_PER_MM;
			try
			{
				Bitmap bmp = Tool.BitmapFromFile(tempPathFileName);
				// Same mirroring as text, clamped at 0. XPos 5, YPos 10, zero offsets and a bitmap
				// 240 wide give x = 60 and y = 639 - 240 - 120 = 279. They are passed swapped, so
				// device x is 279 and device y is 60.
				int y = XMAX - bmp.Width - (field.YPos + Printer.dy) * PTS_PER_MM;
				if (y < 0)
					y = 0;
				this.PrintPicture(y, x, bmp);
			}
			catch (Exception ex)
			{
				GGlobal.Trace(TraceLevel.Severe, "Error printing image <" + tempPathFileName + "> : " + ex.Message);
			}
			
			try
			{
				// The temporary bitmap is removed whether or not printing worked, and a failed
				// delete is ignored.
				File.Delete(tempPathFileName);
			}
			catch
			{ }
		}

		private void PrintPicture(int x, int y, Bitmap bmp)
		{
			// Device x is moved down to a multiple of 16 and the width grows by the same shift,
			// with pixel data requested at that offset. For example, x = 279 gives a shift of 7, x
			// = 272 and a width 7 dots wider than the bitmap.
			int xShift = x % 16;

			x -= xShift;

			int width = bmp.Width + xShift;

			byte[] data = PrintContext.GetBitmapPixelData(bmp, xShift);

			this.co460.SetBitmapData(x, y, width, bmp.Height, 0, BitmapAttributes.Normal, data);
		}

		/// <summary>
		/// Only for UPCA, EAN13, EAN8 and UPCE
		/// </summary>
		/// <param name="field"></param>
		private void EditBarCodeField(GRField field, string humanReadableBC, bool alwaysPrintHumanReadable)
		{
			if (string.IsNullOrEmpty(field.Info))
				return;

			// Field millimetres become dots with the printer offsets, and Y is mirrored against
			// XMAX and clamped at 0. Unlike pictures, no bitmap width is subtracted.
			int x = (field.XPos + Printer.dx) * PTS_PER_MM;
			int y = XMAX - (field.YPos + Printer.dy) * PTS_PER_MM;
			if (y < 0)
				y = 0;

			RecordingType recordingType;
			// The four listed formats map to their own recording types, and every other format is
			// sent as DataMatrix.
			switch ((GDeclaration.EBarCodeFormat)field.Format)
			{
				case GDeclaration.EBarCodeFormat.UPCE:
					recordingType = RecordingType.UPCE;
					break;
				case GDeclaration.EBarCodeFormat.EAN8:
					recordingType = RecordingType.EAN8;
					break;
				case GDeclaration.EBarCodeFormat.EAN13:
					recordingType = RecordingType.EAN13;
					break;
				case GDeclaration.EBarCodeFormat.UPCA:
					recordingType = RecordingType.UPCA;
					break;
				default:
					// QrCode, 2D QRCode, Code128, Code 128 B, Code 128 C
					recordingType = RecordingType.DataMatrix;
					break;
			}

			BarcodeDirection direction;
			switch ((GDeclaration.EFieldWritingDirection)field.WritingDirection)
			{
				case GDeclaration.EFieldWritingDirection.ToRight:
					direction = BarcodeDirection.Normal;
					break;

				case GDeclaration.EFieldWritingDirection.ToLeft:
					direction = BarcodeDirection.Rotate180;
					break;

				case GDeclaration.EFieldWritingDirection.ToUp:
					direction = BarcodeDirection.Rotate270;
					break;

				case GDeclaration.EFieldWritingDirection.ToDown:
					direction = BarcodeDirection.Rotate90;
					break;
				default:
					// Direction values outside the four named ones are passed to the device
					// unchanged.
					direction = (BarcodeDirection)field.WritingDirection;
					break;
			}

			Co460BarcodeBlock barcodeBlock = new Co460BarcodeBlock();
			barcodeBlock.RecordingType = recordingType;
			barcodeBlock.BlockData = Encoding.ASCII.GetBytes(field.Info);
			// The mirrored Y becomes the device X position and the field X becomes the device Y,
			// matching the text and picture mapping.
			barcodeBlock.PositionX = y;
			barcodeBlock.PositionY = x;
			barcodeBlock.Direction = direction;
			// Bar height comes from the field's YDim in millimetres. For example, 8 mm becomes 96
			// dots.
			barcodeBlock.Height = field.YDim * PTS_PER_MM;
			barcodeBlock.Border = true;
			co460.SetBarcodeData(barcodeBlock);

			// The readable text prints when the caller forces it or when the field style is 1.
			if (alwaysPrintHumanReadable || field.Style == 1)
				EditReadableBC(humanReadableBC, field.XPos, field.YPos, field.WritingDirection);
		}

		private void EditReadableBC(string text, int x, int y, int dir)
		{
			if (String.IsNullOrEmpty(text))
				return;

			switch ((GDeclaration.EFieldWritingDirection)dir)
			{
				case GDeclaration.EFieldWritingDirection.ToRight:
					x -= 3;
					break;
				case GDeclaration.EFieldWritingDirection.ToLeft:
					x += 3;
					break;
				case GDeclaration.EFieldWritingDirection.ToUp:
					y += 3;
					break;
				case GDeclaration.EFieldWritingDirection.ToDown:
					y -= 3;
					break;
			}

			GRField field = new GRField();
			field.FieldType = GDeclaration.EFieldType.Text;
			field.Info = text;
			field.XPos = (short)x;
			field.YPos = (short)y;
			// The readable line is drawn as a plain text field with 2 by 2 mm dimensions and the
			// barcode's writing direction.
			field.XDim = 2;
			field.YDim = 2;
			field.WritingDirection = (short)dir;
			EditTextField(field);
		}

		#endregion

		#region Cancel

		public override GDeclaration.ERequestStatus Cancel(GRequest request)
		{
			if (!this.CheckStatusUpdateRequest(request))
				return request.Status;
			// Cancel_ does the work once the printer is ready, and the status is published once.
			this.Cancel_(request);
			request.UpdateInProcess();
			return request.Status;
		}

		private bool CancelKeycardExternal(GRequest request)
		{
            // External keycards are not fed or ejected. Only the encoding is cancelled, and
            // JobCancelled is set only when that succeeds.
            using (BLLCo460 bll = new BLLCo460(this.co460))
            {
                if (!GKDEncode.ACCancelKeycard(bll, request, request.IsKeycardExternal()))
                    return false;
            }

            request.Status = GDeclaration.ERequestStatus.JobCancelled;
            return true;
        }

        private bool CancelKeycard(GRequest request, PrintParameters pparams)
		{
			// Feeds the card, cancels its encoding, then finishes it one of three ways. With a
			// printing format and no fields, it erases a thermo-rewrite card or ejects the card.
			// With a format and fields, it reprints. Otherwise it ejects. Each failure ejects and
			// returns false.
			if (!this.GetTicket(request))
				return false;

			using (BLLCo460 bll = new BLLCo460(this.co460))
			{
				if (!GKDEncode.ACCancelKeycard(bll, request, request.IsKeycardExternal()))
				{
					this.EjectTicket();
					return false;
				}

				#region Impression sur fond utilise par IGPAS
				if (request.PrintingFormatCode.Value != "" && request.NumberOfField == 0)
				{
					try
					{
						// The erase ends with the card at the read/write position, not the source.
						if (pparams.IsThermoRewrite)
							this.EraseTicketThermoRewrite(pparams, TransportPosition.TransportReadWrite);
						else
							this.EjectTicket();
					}
					catch (Exception ex)
					{
                        this.HandleException(request, ex);
                        this.EjectTicket();
						return false;
					}
				}
				else if (request.PrintingFormatCode.Value != "" && request.NumberOfField > 0)
				{
					try
					{
						this.PreparePrint();
						this.EditFields(request);
						this.PrintCard(pparams);
					}
					catch (Exception ex)
					{
                        this.HandleException(request, ex);
                        this.EjectTicket();
						return false;
					}
				}
				else
					this.EjectTicket();
				#endregion
			}

			request.Status = GDeclaration.ERequestStatus.JobCancelled;
			return true;
		}

		private bool CancelPaper(GRequest request, PrintParameters pparams)
		{
			if (!this.GetTicket(request))
				return false;

			// Paper cancels every access permission on the request before reprinting or ejecting.
			// A failure ejects the card and leaves the status set by the access-control call.
			if (!GAccessControl.CancelAllPermissionsInRequest(request))
			{
				this.EjectTicket();
				return false;
			}
			
			if (request.PrintingFormatCode.Value != "" && request.NumberOfField > 0)
			{
				try
				{
					this.PreparePrint();
					EditFields(request);
					this.PrintCard(pparams);
				}
				catch (Exception ex)
				{
                    this.HandleException(request, ex);
                    this.EjectTicket();
					return false;
				}
			}
			else
				this.EjectTicket();

			request.Status = GDeclaration.ERequestStatus.JobCancelled;
			return true;
		}

		/// <summary>
		/// On ejecte le keycard pour annuler le keycard
		/// Chip ecrit une valeur liste noire a modifier
		/// On sort le nombre d'enregistrements demande
		/// </summary>
		private void Cancel_(GRequest request)
		{
			PrintParameters pparams = GetPrintParameters(request);

			request.Status = GDeclaration.ERequestStatus.PrintingInProcess;
			request.UpdateInProcess();

			// Picks the external keycard, keycard or paper path. Only a path ending in
			// JobCancelled marks the request complete; any other status it or its callee set stays
			// in place.
			if (request.IsKeycardExternal())
				CancelKeycardExternal(request);
            else if (request.IsKeyCard())
                CancelKeycard(request, pparams);
			else
                CancelPaper(request, pparams);

			if (request.Status == GDeclaration.ERequestStatus.JobCancelled)
				request.NumberOfPrinted = request.Quantity;
		}

		#endregion

		private void PreparePrint()
		{
			// Starts a card data download from the manager's source position to the read/write
			// position. Every print path calls it before drawing and calls PrintCard afterwards.
			co460.StartTicketDataDownload(this._paperSourceMgr.SourcePosition, TransportPosition.TransportReadWrite, 0, 0);
		}

		private void PrintCard(PrintParameters pparams)
		{
			// Uses the manager's coding options, plus DisableDynamicTopEdge for metamorphosis
			// media. The print parameters are cast to byte, which keeps only the low 8 bits: 300
			// would become 44.
			CodingOptions codingOptions = this._paperSourceMgr.CodingOptions;
			if (pparams.UseMetamorphosis)
				codingOptions |= TorvoZo.Devices.Co460.CodingOptions.DisableDynamicTopEdge;

			co460.WriteCard(0, codingOptions, 0, (byte)pparams.HeatingTime, (byte)pparams.Pressure, (byte)pparams.FastEraseTime);
		} 

        #endregion

		#region IPrinterReadPermission Members

        bool IPrinterReadPermission.EjectCard(GRequest request)
        {
            if (!this.CheckStatusUpdateRequest(request))
                return false;

            // External keycards stay where they are, and only the status is reset to DriverReady.
            if (!request.IsKeycardExternal())
				this.EjectTicket();
			
            request.Status = GDeclaration.ERequestStatus.DriverReady;
            request.UpdateInProcess();
            return true;
        }

        bool IPrinterReadPermission.ReadPermission(GRequest request)
        {
            // A failed status check is stored on the request but not published.
            if (!this.CheckStatusNoUpdateRequest(request))
                return false;

			if (request.IsPaper())
			{
				// For paper, the permission is the printed barcode. A failed read sets
				// krReadingMediaError.
				if (!this.ReadPermissionBarCode(request))
				{
					request.Status = GDeclaration.ERequestStatus.krReadingMediaError;
					return false;
				}
			}
			else
			{
                if (!this.GetTicket(request))
                    return false;

				using (BLLCo460 bll = new BLLCo460(this.co460))
                {
                    // The read result is not checked, and DriverReady is set afterwards either
                    // way. Cards from the passive source are not ejected.
                    GKDEncode.ReadPermission(bll, request, request.IsKeycardExternal());
                }

                if (request.PaperSource != GDeclaration.EPaperSource.SourcePassive)
                    this.EjectTicket();
                    
            }

            request.Status = GDeclaration.ERequestStatus.DriverReady;
            return true;
        }

		private bool ReadPermissionBarCode(GRequest request)
		{
			PhysicalCardDataCollection physicalCardData;
			try
			{
				try
				{
					// The card is ejected in every case, including a failed read, which is traced
					// and returns false.
					physicalCardData = this.co460.ReadCardData(TransportPosition.TransportRead, (SensorFlags)1, 0);
				}
				catch (Exception ex)
				{
					GGlobal.Trace(TraceLevel.Info, "ReadPermissionBarCode Error: " + ex.Message);
					return false;
				}
			}
			finally
			{
				this.EjectTicket();
			}

			// Only a first block that is a barcode block counts. Its bytes are stored as ASCII
			// barcode data.
			if (physicalCardData == null || physicalCardData.Count == 0)
				return false;

			Co460BarcodeBlock barcodeBlock = physicalCardData[0] as Co460BarcodeBlock;
			if (barcodeBlock == null)
				return false;

			request.BarcodeData = Encoding.ASCII.GetString(barcodeBlock.BlockData);
            return true;
		}

		bool IPrinterReadPermission.GetSerialNumber(GRequest request)
		{
			// Cleared first, so every failure leaves an empty serial number.
			request.SerialNumber.Value = "";

			if (!this.CheckStatusUpdateRequest(request))
				return false;

			if (!this.GetTicket(request))
			{
				request.UpdateInProcess();
				return false;
			}

            // Customer personal data is read only from keycards. Paper is fed and ejected without
            // any read.
            if (request.IsKeyCard())
            {
                using (BLLCo460 bll = new BLLCo460(this.co460))
                {
                    GKDEncode.ReadPersoClient(bll, request, request.IsKeycardExternal());
                }
            }

			if (!request.IsKeycardExternal())
				this.EjectTicket();
			
			request.Status = GDeclaration.ERequestStatus.DriverReady;
			// Marks the request complete so it is not handled again.
			request.NumberOfPrinted = request.Quantity;

			request.UpdateInProcess();
			return true;
		}

		#endregion

		#region IPrinterRecycle Members

		GDeclaration.ERequestStatus IPrinterRecycle.Recycle(GRequest request)
		{
			// Paper cannot be recycled and returns PaperMedium. A maxLoop of 0 means no limit:
			// cards are fed and recycled until a feed, recycle or erase fails. External keycards,
			// and requests carrying a serial number to check, get exactly one pass.
			PrintParameters pparams = GetPrintParameters(request);

			if (!this.CheckStatusUpdateRequest(request))
				return request.Status;

			if (request.IsPaper())
			{
				request.Status = GDeclaration.ERequestStatus.PaperMedium;
				request.UpdateInProcess();
				return request.Status;
			}

			using (BLLCo460 bll = new BLLCo460(this.co460))
			{
				int maxLoop = request.IsKeycardExternal() ? 1 : 0;
				if (!String.IsNullOrEmpty(request.SerialNumberToCheck.Value))
					maxLoop = 1;

				for (int i = 0; maxLoop <= 0 || i < maxLoop; i++)
				{
					if (!this.GetTicket(request))
						break;

					if (!GKDEncode.Recycle(bll, request, request.IsKeycardExternal()))
					{
						// A card whose recycling failed is moved back to the read position, not
						// cleaned out.
						this.EjectTicket(false);
						break;
					}

					if (!request.IsKeycardExternal())
					{
						try
						{
							// A recycled thermo-rewrite card is erased with its transport ending
							// at read/write; other cards are ejected.
							if (pparams.IsThermoRewrite)
								this.EraseTicketThermoRewrite(pparams, TransportPosition.TransportReadWrite);
							else
								this.EjectTicket();
						}
						catch (Exception ex)
						{
							HandleException(request, ex);
							EjectTicket();
							break;
						}
					}
				}
			}
			// Both counters follow the number of keycards actually recycled, so a run that stops
			// early reports what was done.
			request.NumberOfPrinted = request.NumberOfRecycledKeycard;
			request.Quantity = request.NumberOfRecycledKeycard;
			request.UpdateInProcess();
			return request.Status;
		}

		#endregion

		#region IPrinterMonetic Members

		GDeclaration.ERequestStatus IPrinterMonetic.TreatMonetic(GRequest request)
		{
			if (!this.CheckStatusUpdateRequest(request))
				return request.Status;

			this.TreatMonetic_(request);
			request.UpdateInProcess();
			return request.Status;
		}

		private void TreatMonetic_(GRequest request)
		{
			// Paper has no monetic data and returns PaperMedium.
			if (request.IsPaper())
			{
				request.Status = GDeclaration.ERequestStatus.PaperMedium;
				return;
			}

			// Erase only ejects the card in the coder, and no card is fed first.
			if (request.MoneticFunction == GDeclaration.ERTRequestMoneticType.Erase)
			{
				if (!request.IsKeycardExternal())
					this.EjectTicket();
				request.Status = GDeclaration.ERequestStatus.DriverReady;
				return;
			}

            // A failed feed keeps the status GetTicket set. On success the ready status from the
            // check stands unless the encoder changes it.
            if (!this.GetTicket(request))
                return;

			using (BLLCo460 bll = new BLLCo460(this.co460))
			{
				switch (request.MoneticFunction)
				{
					case GDeclaration.ERTRequestMoneticType.None:
						return;
					case GDeclaration.ERTRequestMoneticType.Read:
                        GKDEncode.ReadMonetic(bll, request, request.IsKeycardExternal());
						break;
					case GDeclaration.ERTRequestMoneticType.Write:
                        GKDEncode.WriteMonetic(bll, request, request.IsKeycardExternal());
						break;
				}

                // The card is ejected only when the request asks for it, and never for external
                // keycards.
                if (request.MoneticWithEject && !request.IsKeycardExternal())
                    this.EjectTicket();
			}
		}

		#endregion

		#region IPrinterRental Members

		GDeclaration.ERequestStatus IPrinterRental.RentalRead(GRequest request)
		{
			if (!this.CheckStatusUpdateRequest(request))
				return request.Status;

			// Rental data exists only on keycards; anything else returns PaperMedium.
			if (!request.IsKeyCard())
			{
				request.Status = GDeclaration.ERequestStatus.PaperMedium;
				request.UpdateInProcess();
				return request.Status;
			}

			request.Status = GDeclaration.ERequestStatus.PrintingInProcess;
			request.UpdateInProcess();

			if (!this.GetTicket(request))
			{
				request.UpdateInProcess();
				return request.Status;
			}

			using (BLLCo460 bll = new BLLCo460(this.co460))
			{
				// The read result is not checked. The card is ejected, except for external
				// keycards, and the request is marked complete.
				GKDEncode.ReadRental(bll, request, request.IsKeycardExternal());
			}
			if (!request.IsKeycardExternal())
				this.EjectTicket();

			request.NumberOfPrinted = request.Quantity;
			request.UpdateInProcess();
			return request.Status;
		}

		GDeclaration.ERequestStatus IPrinterRental.RentalWrite(GRequest request)
		{
			if (!this.CheckStatusUpdateRequest(request))
				return request.Status;

			this.RentalWrite_(request);
			request.UpdateInProcess();
			return request.Status;
		}

		/// <summary>
		/// Ecriture de la location sur keycard
		/// </summary>
		private void RentalWrite_(GRequest request)
		{
			PrintParameters pparams = GetPrintParameters(request);

			// Feed, encode the rental, print the fields, then eject. The printing and ejecting
			// steps are skipped for external keycards, which end in JobInProcess instead of
			// DriverReady. A failed feed or encoding returns with the status set by that step.
			if (!request.IsKeyCard())
			{
				request.Status = GDeclaration.ERequestStatus.PaperMedium;
				return;
			}

			request.Status = GDeclaration.ERequestStatus.PrintingInProcess;
			request.UpdateInProcess();

			if (!this.GetTicket(request))
				return;

			using (BLLCo460 bll = new BLLCo460(this.co460))
			{
				if (!GKDEncode.RentalCode(bll, request, request.IsKeycardExternal()))
					return;
			}

			if (!request.IsKeycardExternal())
			{
				try
				{
					this.PreparePrint();
					this.EditFields(request);
					this.PrintCard(pparams);
				}
				catch (Exception ex)
				{
                    this.HandleException(request, ex);
					return;
				}
			}

			if (!request.IsKeycardExternal())
				this.EjectTicket();

			request.NumberOfPrinted = request.Quantity;
			if (request.IsKeycardExternal())
				request.Status = GDeclaration.ERequestStatus.JobInProcess;
			else
				request.Status = GDeclaration.ERequestStatus.DriverReady;
		}

		#endregion

		private void EjectTicketCleanOut()
		{
			try
			{
				// Clears the card out of the read/write position. Errors are traced, not thrown,
				// so callers already handling a failure carry on.
				this.co460.CleanOut(TransportPosition.TransportReadWrite, 0);
			}
			catch (Exception ex)
			{
				GGlobal.Trace(TraceLevel.Severe, "EjectTicket Error: " + ex.Message);
			}
		}

		private void EjectTicket(bool withEjection)
		{
			try
			{
				// With ejection, the CoderUnlimitedSlavForGhent type uses a transport between the
				// source and read/write positions, while other types clean the card out. Without
				// ejection, the transport goes between the source and read positions. Errors are
				// only traced.
				if (withEjection)
				{
                    if (Printer.PrinterType.Code == GDeclaration.EPrinterType.CoderUnlimitedSlavForGhent)
						this.co460.Transport(TransportPosition.TransportSource, TransportPosition.TransportReadWrite, 
							 TransportOptions.None);
					else
						this.co460.CleanOut(TransportPosition.TransportReadWrite, 0);
				}
				else
					this.co460.Transport(TransportPosition.TransportSource, TransportPosition.TransportRead, 
						 TransportOptions.None);
			}
            catch (Exception ex)
            {
				GGlobal.Trace(TraceLevel.Severe, "EjectTicket Error: " + ex.Message);
            }
		}

		private void EjectTicket()
		{
			this.EjectTicket(true);
		}

		/// <summary>
		/// For thermo rewrite, erase the ticket during recycling
		/// </summary>
		internal void EraseTicketThermoRewrite(PrintParameters prt, TransportPosition dest)
		{
			// The download runs from the source position to the given destination. The erase can
			// cover only the first EraseLength millimetres: 50 mm limits it to dots 0 to 600,
			// while 100 mm (1200 dots) is cut to 1023.
			co460.StartTicketDataDownload(TransportPosition.TransportSource, dest, 0, 0);
			if (prt.EraseLength > 0)
			{
				const UInt16 top = 0;
				UInt16 bottom = (UInt16)(prt.EraseLength * PTS_PER_MM);

				if (bottom > YMAX)
					bottom = YMAX;

				co460.RestrictGraphicsArea(top, bottom);
			}

			// Writes with EraseCurrentField and the erase time, unlike PrintCard, which uses the
			// fast erase time.
			co460.WriteCard(0, TorvoZo.Devices.Co460.CodingOptions.EraseCurrentField, 0,
					(byte)prt.HeatingTime, (byte)prt.Pressure, (byte)prt.EraseTime);

		}

		public PrintParameters GetPrintParameters(GRequest request)
		{
			// Print settings depend on the support, the coder family and the request's cash desk
			// and company codes.
			return PrintParameters.GetFromSupportAndCoder(request.Support, CoderFamily.CoderUnlimited,
				new GCodeAndCompany(request.CashDeskCode.Value, request.CompanyCode.Value));
		}

	    private MediaKind GetMediaKind(GCodeAndCompany supportCode)
		{
			// Returns null at the first missing link: no support code, no support, or no support
			// type. CodeKeycard treats null as a medium that is not thermo-rewrite.
			if (supportCode == null || String.IsNullOrEmpty(supportCode.Code))
				return null;

			GSupport support = GDataProxy.GetSupport(supportCode);
			if (support == null)
				return null;

            GSupportType sType = GSupportType.Find(support.SupportType_CompanyCode.Value, support.SupportType_Code.Value);
			if (sType == null)
				return null;

			return sType.Kind;
		}

		internal string GetVersionString()
		{
			if (this.co460 == null)
				return String.Empty;

			StringBuilder sb = new StringBuilder();
            string versions;
			try
			{
				// The first line holds the version and serial number. One line follows for each
				// RFID component, where Appl is shown as RFID. With Major 1, Minor 2, Build 3,
				// prefix XX and extension bin, a Script gives "Script: XX010203.bin" and other
				// categories give "RFID: V1.2.3 XX010203.bin".
				sb.Append(this.co460.VersionString + " " + this.co460.SerialNumber);
				sb.AppendLine();

				if (this.co460.VersionInfo != null)
					foreach (VersionInfo vi in this.co460.VersionInfo)
					{
						if (vi.ComponentCategory.Equals("RFID"))
						{
							string cat = vi.FirmwareCategory;
							if (cat == "Appl")
								cat = "RFID";

							if (vi.FirmwareCategory.Equals("Script"))
								sb.AppendFormat("  {0}: {1}{2:D2}{3:D2}{4:D2}.{5}", cat,
									vi.FirmwareFilePrefix, vi.FirmwareVersion.Major, vi.FirmwareVersion.Minor,
									vi.FirmwareVersion.Build, vi.FirmwareFileExtension);
							else
								sb.AppendFormat("  {0}: V{2}.{3}.{4} {1}{2:D2}{3:D2}{4:D2}.{5}", cat,
									vi.FirmwareFilePrefix, vi.FirmwareVersion.Major, vi.FirmwareVersion.Minor,
									vi.FirmwareVersion.Build, vi.FirmwareFileExtension);

							sb.AppendLine();
						}
					}

				if (this._utilisationInfo != null)
					foreach (ComponentInfo ci in this._utilisationInfo)
					{
						// Every component except the factory status is listed, with trailing NUL
						// characters removed. The module bits come last.
						if (ci.Id != ComponentId.FactoryStatus)
						{
							sb.AppendFormat("  {0} {1}", ci.Id, ci.Info.TrimEnd(new char[] { '\0' }));
							sb.AppendLine();
						}
					}

				if (this._coInfo != null)
					sb.Append("  " + this._coInfo.Bits.ToString());

				versions = sb.ToString();
			}
			catch (Exception ex)
			{
				// Any exception drops the partial text and returns an empty string.
				GGlobal.Trace(TraceLevel.Severe, "MakeVersionString Error: " + ex.Message);
				versions = string.Empty;
			}

			return versions;
		}

        #region IFirmwareUpdatable

        /// <summary>
        /// Written by the device event handlers during ApplyFirmwareUpdate and read by
        /// GetFirmwareUpdateProgress.
        /// </summary>
        private int _firmwareUpdatePercentage = 0;
        private FirmwareDownloadStateEnum _firmwareUpdateState = FirmwareDownloadStateEnum.Indeterminated;

        /// <summary>
        /// Firmware Types
        /// </summary>
        private enum FirmwareType
        {
            Undefined = 0,
            MainAppl,
            RfidAppl,
            RfidBoot,
            RfidScript
        }

        /// <summary>
        /// Pairs a display label with a file wildcard. The same wildcard serves the file dialog
        /// filter, the directory search and, once turned into a regular expression, the
        /// classification of a chosen file.
        /// </summary>
        private class FirmwarePattern
        {
            public string Name { get; private set; }
            public string FilePattern { get; private set; }

            public FirmwarePattern(string name, string filePattern)
            {
                this.Name = name;
                this.FilePattern = filePattern;
            }
        }

        private void ResetFirmwareDownloadProgress()
        {
            this._firmwareUpdatePercentage = 0;
            this._firmwareUpdateState = FirmwareDownloadStateEnum.Indeterminated;
        }

        internal string GetFirmwareFilenameFilter()
        {
            // Builds pairs in the label|pattern form used by file dialog filters, for example
            // "Name A|X??????.a|Name B|Y??????.b". Types without a pattern are skipped, so the
            // result may be empty; it is null when no device exists.
            if (this.co460 == null)
                return null;

            StringBuilder filterBuilder = new StringBuilder();

            foreach (FirmwareType type in new[] { FirmwareType.MainAppl, FirmwareType.RfidAppl, FirmwareType.RfidBoot, FirmwareType.RfidScript })
            {
                FirmwarePattern firmwarePattern = this.GetFirmwareFilePattern(type);

                if (firmwarePattern != null)
                {
                    if (filterBuilder.Length > 0)
                        filterBuilder.Append("|");

                    filterBuilder.AppendFormat("{0}|{1}", firmwarePattern.Name, firmwarePattern.FilePattern);
                }
            }

            return filterBuilder.ToString();
        }

        private FirmwarePattern MakeFirmwareFilename(VersionInfo vi)
        {
            string etcInfo = string.Empty;
            // Files for the CE and CB prefixes carry a "_24Mhz" suffix. A CE file with extension
            // hex gives the pattern "CE??????_24Mhz.hex": six wildcard characters for the version
            // digits.
            if (vi.FirmwareFilePrefix.Equals("CE") || vi.FirmwareFilePrefix.Equals("CB"))
                etcInfo = "_24Mhz";

            bool isMain = vi.ComponentCategory.Equals("Main", StringComparison.OrdinalIgnoreCase);
            bool isAppl = vi.FirmwareCategory.Equals("Appl", StringComparison.OrdinalIgnoreCase);

            // The label uses the device type for the main component and the board id otherwise,
            // followed by "Firmware" for applications or the firmware category for anything else.
            string details = (isMain ? vi.DeviceType : vi.BoardId) + ' ' + (isAppl ? "Firmware" : vi.FirmwareCategory);
            return new FirmwarePattern(details, string.Format("{0}??????{1}.{2}", vi.FirmwareFilePrefix, etcInfo, vi.FirmwareFileExtension));
        }

        private FirmwarePattern GetFirmwareFilePattern(FirmwareType ftype)
        {
            if (this.co460 == null)
                return null;

            // overwrite logic for Iris MDP
            if (ftype == FirmwareType.RfidScript)
            {
                // The script pattern exists only for an SD805 application with bootloader 1.0.6 or
                // later; any other device has no script pattern.
                if (this.co460.Bll4Device.ApplicationVersionInfo?.DeviceType == "SD805" &&
                    this.co460.Bll4Device.BootloaderVersionInfo != null &&
                    this.co460.Bll4Device.BootloaderVersionInfo.FwVersion >= new Version(1, 0, 6))
                    return new FirmwarePattern("SD805 Script", "*.p70");
                else
                    return null;
            }

            // fill the default pattern
            foreach (VersionInfo vi in this.co460.VersionInfo)
            {
                switch (ftype)
                {
                    case FirmwareType.MainAppl:
                        if (vi.ComponentCategory == "Main" && vi.FirmwareCategory == "Appl")
                            return MakeFirmwareFilename(vi);
                        break;
                    case FirmwareType.RfidAppl:
                        if (vi.ComponentCategory == "RFID" && vi.FirmwareCategory == "Appl")
                            return MakeFirmwareFilename(vi);
                        break;
                    case FirmwareType.RfidBoot:
                        if (vi.ComponentCategory == "RFID" && vi.FirmwareCategory == "Boot")
                            return MakeFirmwareFilename(vi);
                        break;
                }
            }

            return null;
        }

        private string RegExFromFilePattern(string pattern)
        {
            // Escapes the pattern, then turns the escaped * and ? back into wildcards. For
            // example, "CE??????_24Mhz.hex" becomes "^CE......_24Mhz\.hex$".
            return "^" + Regex.Escape(pattern).Replace("\\*", ".*").Replace("\\?", ".") + "$";
        }

        private FirmwareType GetFirmwareType(string filename)
        {
            FileInfo fi = new FileInfo(filename);

            // Types are tried in a fixed order, and the first whose pattern matches the file name,
            // ignoring case, wins.
            foreach (FirmwareType ftype in new[] { FirmwareType.MainAppl, FirmwareType.RfidAppl, FirmwareType.RfidBoot, FirmwareType.RfidScript })
            {
                FirmwarePattern firmwarePattern = this.GetFirmwareFilePattern(ftype);
                if (firmwarePattern != null && Regex.IsMatch(fi.Name, this.RegExFromFilePattern(firmwarePattern.FilePattern), RegexOptions.IgnoreCase))
                    return ftype;
            }
            return FirmwareType.Undefined;
        }
        
        public GFirmwareUpdate[] QueryFirmwareUpdates()
        {
            // Needs a ready coder and a firmware directory for the printer type. It checks the
            // main firmware, the bootloader and the RFID application, and returns null when none
            // of them has a newer file.
            if (this.GetStatus() != GDeclaration.ERequestStatus.DriverReady)
                return null;

            string updateDirectory = Printer.PrinterType.GetFirmwareUpdateDirectory();
            if (string.IsNullOrEmpty(updateDirectory))
                return null;

            List<GFirmwareUpdate> firmwareUpdates = new List<GFirmwareUpdate>();

            // check main firmware
            this.AddFirmwareUpdate(firmwareUpdates, updateDirectory, this.FormatVersion(this.co460.Version), FirmwareType.MainAppl);

            // check bootloader
            if (this.co460.Bll4Device.BootloaderVersionInfo != null)
            {
                // The bootloader version uses the same two-digit format as FormatVersion so the
                // string comparison in AddFirmwareUpdate works.
                Version fw = this.co460.Bll4Device.BootloaderVersionInfo.FwVersion;
                this.AddFirmwareUpdate(
                    firmwareUpdates, updateDirectory, string.Format("{0:00}.{1:00}.{2:00}", fw.Major, fw.Minor, fw.Build), FirmwareType.RfidBoot);
            }
            
            // check application
			if (this.co460.Bll4Device.ApplicationVersionInfo != null)
				this.AddFirmwareUpdate(firmwareUpdates, updateDirectory, this.FormatVersion(this.co460.Bll4Device.ApplicationVersionInfo.FwVersion), FirmwareType.RfidAppl);

			if (firmwareUpdates.Count == 0)
                return null;
            return firmwareUpdates.ToArray();
        }

        private void AddFirmwareUpdate(List<GFirmwareUpdate> updList, string path, string currentVersion, FirmwareType ftype)
        {
            FirmwarePattern firmwarePattern = this.GetFirmwareFilePattern(ftype);
            if (firmwarePattern == null)
                return;

            string[] files = Directory.GetFiles(path, firmwarePattern.FilePattern);

            string finalVersion = currentVersion;
            string finalPath = null;

            foreach (string filename in files)
            {
                string file = new FileInfo(filename).Name;

                // Reads the version from the third to eighth characters of the file name. For
                // example, "CE030210.hex" gives "03.02.10", which is newer than a current
                // "03.02.05". The highest version found above the current one wins.
                string fileVersion = file.Substring(2, 2) + '.' + file.Substring(4, 2) + '.' + file.Substring(6, 2);
                if (fileVersion.CompareTo(finalVersion) > 0)
                {
                    finalVersion = fileVersion;
                    finalPath = Path.Combine(path, filename);
                }
            }

            if (finalPath != null)
                updList.Add(new GFirmwareUpdate(finalPath, firmwarePattern.Name));
        }

        private string FormatVersion(Version version)
        {
            // Pads every part to two digits, so 3.2.5 becomes "03.02.05" and string order matches
            // version order for parts below 100.
            return string.Format("{0:00}.{1:00}.{2:00}", version.Major, version.Minor, version.Build);
        }

        /// <summary>
        /// Performs the Firmware Update and returns true if firmware update has been succesfully performed
        /// </summary>
        /// <param name="firmwareUpdate"></param>
        /// <returns></returns>
        public bool ApplyFirmwareUpdate(GFirmwareUpdate firmwareUpdate)
        {
            try
            {
                // Any failure is traced and returned as false. On success, the new version string
                // is traced.
                this.ApplyFirmwareUpdate(firmwareUpdate.Filename);
            }
            catch (Exception ex)
            {
                GGlobal.Trace(TraceLevel.Severe, "ApplyFirmwareUpdate <" + firmwareUpdate.Filename + "> Error: " + ex.Message);
                return false;
            }

            GGlobal.Trace(TraceLevel.Info, "ApplyFirmwareUpdate {0} : Success", firmwareUpdate.Filename);
            GGlobal.Trace(TraceLevel.Info, this.GetVersionString());
            return true;
        }

        private void ApplyFirmwareUpdate(string filename)
	    {
            // Progress is reset before classifying the file, so a rejected file leaves 0 percent.
            this.ResetFirmwareDownloadProgress();

            FirmwareType ftype = this.GetFirmwareType(filename);
            if (ftype == FirmwareType.Undefined)
                throw new Exception("Invalid firmware file : " + filename);
            
            try
            {
                this.co460.NotifySent += this.co460_NotifySent;
                this.co460.FirmwareUpdateChanged += this.co460_FirmwareUpdateChanged;
                this.co460.Bll4Device.FirmwareUpdateChanged += this.Bll4Device_FirmwareUpdateChanged;

                // The main firmware goes through the main device. For the RFID parts, a main
                // firmware of 3.2 or later within major version 3 uses the main device's BLL
                // update; any other version, such as 3.1 or 4.0, updates the BLL device directly.
                if (ftype == FirmwareType.MainAppl)
                    this.co460.UpdateFirmwareMain(filename);
                else if (this.co460.Version.Major == 3 && this.co460.Version.Minor >= 2)
                    this.co460.UpdateFirmwareBll4(filename);
                else
                    this.co460.Bll4Device.UpdateFirmware(filename);

            }
			finally
			{
                this.co460.NotifySent -= this.co460_NotifySent;
                this.co460.Bll4Device.FirmwareUpdateChanged -= this.Bll4Device_FirmwareUpdateChanged;
			}
	    }

        private void co460_NotifySent(object sender, NotifySentEventArgs e)
        {
            DownloadNotifyEventArgs de = e as DownloadNotifyEventArgs;
            if (de != null)
            {
                // The download percentage is copied for every download notification. The state
                // becomes ApplyingFirmware at the last chunk and Indeterminated for every other
                // chunk.
                this._firmwareUpdatePercentage = (int)de.PercentageDone;
                switch (de.DownloadState)
                {
                    case DownloadNotifyEventArgs.State.LastChunk:
                        this._firmwareUpdateState = FirmwareDownloadStateEnum.ApplyingFirmware;
                        break;

                    default:
                        this._firmwareUpdateState = FirmwareDownloadStateEnum.Indeterminated;
                        break;
                }
            }
        }

        private void co460_FirmwareUpdateChanged(object sender, FirmwareUpdateChangedEventArgs e)
        {
            // Progress from the main device's own update event.
            this._firmwareUpdatePercentage = e.UpdateProgress;
        }

        private void Bll4Device_FirmwareUpdateChanged(object sender, FirmwareUpdateChangedEventArgs e)
        {
            // Progress from the BLL device's update event.
            this._firmwareUpdatePercentage = e.UpdateProgress;
        }

        public GDevice.FirmwareUpdateProgress GetFirmwareUpdateProgress()
        {
            // A snapshot of the values the event handlers last wrote.
            return new GDevice.FirmwareUpdateProgress(this._firmwareUpdatePercentage, this._firmwareUpdateState);
        }
        #endregion
	}
}
