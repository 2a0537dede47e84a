using System;
using TorvoZo.Communications;

namespace GKDLibCS
{
    /// <summary>
    /// The read/write unit (BLL) of a Co460 coder: its RFID module, reached through the coder's
    /// own link, which stays the coder's.
    /// </summary>
    public class BLLCo460 : BLLDevice, IDisposable
    {
        private readonly TorvoZo.Devices.Co460 _coder;

        public BLLCo460(TorvoZo.Devices.Co460 coder)
        {
            _coder = coder;
        }

        /// <summary>The link's own timeout bounds the answer; a lost link is a timeout.</summary>
        protected internal override string Exchange(string command, int timeoutMs)
        {
            try
            {
                return _coder.Bll4Device.Exchange(command);
            }
            catch (CommunicationException)
            {
                throw new KDLibException(CO_ERROR.CO_ERROR_Timeout, command);
            }
        }

        public void Dispose()
        {
        }
    }
}
