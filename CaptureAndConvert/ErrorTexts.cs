using System;
using DirectShowLib;

namespace CaptureAndConvert
{
    public partial class RecorderException
    {
        /// <summary>The DirectShow text for an HRESULT.</summary>
        private static string GetErrorText(int hr)
        {
            return DsError.GetErrorText(hr);
        }
    }

    public partial class RecorderException_DAB
    {
        /// <summary>The AudioScience HPI text for an HPI error code.</summary>
        private static string GetErrorText(int hr)
        {
            return Module1.HPI_GetErrorText(hr);
        }
    }
}

namespace ElvaRia.Player
{
    public partial class AC3NotFoundException
    {
        /// <summary>Keeps the DirectShow text of the HRESULT as the error text.</summary>
        private void GetErrorText()
        {
            this.errMsg = DsError.GetErrorText(this.hr);
        }
    }

    public partial class SeamlessPlayerException
    {
        /// <summary>Keeps the DirectShow text of the HRESULT as the error text.</summary>
        private void GetErrorText()
        {
            this.errMsg = DsError.GetErrorText(this.hr);
        }
    }
}
