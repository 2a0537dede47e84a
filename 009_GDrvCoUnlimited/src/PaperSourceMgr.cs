using TorvoZo.Devices;
using GDeclaration = GDevice.GDeclaration;

namespace GDrvCoUnlimited
{
	/// <summary>
	/// Brings the medium of a paper source into the coder for the next ticket: a ticket of paper
	/// magazine 1 (also for its SAS source) or 2, or a keycard of tray 1 or 2, goes from the
	/// magazine LCT1 or LCT2 to the source position; a card presented at the passive slot waits
	/// there until the ticket job takes it in.
	/// </summary>
	internal class PaperSourceMgr
	{
		private readonly GGDrvCoUnlimited _driver;
		private readonly bool _noCutEachTicket;

		public PaperSourceMgr(GGDrvCoUnlimited driver, bool noCutEachTicket)
		{
			_driver = driver;
			_noCutEachTicket = noCutEachTicket;
			this.SourcePosition = TransportPosition.TransportSource;
		}

		/// <summary>
		/// Where the medium waits for the ticket job.
		/// </summary>
		public TransportPosition SourcePosition { get; private set; }

		/// <summary>
		/// Options of the ticket's WriteCard: on a printer that does not cut each ticket, a
		/// leporello ticket of a batch that is not its last stays joined to the next.
		/// </summary>
		public Co460.CodingOptions CodingOptions { get; private set; }

		public void GetTicket(GDeclaration.EPaperSource source, int batchNumOrder, int batchQuantity, bool optimizeLeporello)
		{
			this.CodingOptions = _noCutEachTicket && optimizeLeporello && batchNumOrder < batchQuantity
				? Co460.CodingOptions.NoCut : Co460.CodingOptions.None;
			switch (source)
			{
				case GDeclaration.EPaperSource.SourceMDP1:
				case GDeclaration.EPaperSource.SASIMDP1:
				case GDeclaration.EPaperSource.ePaperSourceLC1:
					this.Feed(TransportPosition.TransportLct1);
					break;
				case GDeclaration.EPaperSource.SourceMDP2:
				case GDeclaration.EPaperSource.ePaperSourceLC2:
					this.Feed(TransportPosition.TransportLct2);
					break;
				default:
					this.SourcePosition = TransportPosition.TransportPassive;
					break;
			}
		}

		private void Feed(TransportPosition magazine)
		{
			_driver.co460.Transport(TransportPosition.TransportSource, magazine, TransportOptions.None);
			this.SourcePosition = TransportPosition.TransportSource;
		}
	}
}
