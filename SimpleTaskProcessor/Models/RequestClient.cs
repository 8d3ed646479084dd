using System;

namespace SimpleTaskProcessor.Models
{
    class RequestClient
    {
        public string Domain { get; protected set; }
        public string Name { get; protected set; }
        public string Machine { get; protected set; }

        public RequestClient(string requestDetails)
        {
            SetDetails(requestDetails);
        }

        /// <summary>
        /// Accepts "domain\name@machine". Without '@', Machine stays null; without '\', Domain
        /// stays null. Any parts past the first two are ignored.
        /// </summary>
        private void SetDetails(string requestDetails)
        {
            string strNet = null;
            char[] delimiter = new char[] { '@' };
            // Splitting on '@' first keeps a backslash in the machine part from being read as the
            // domain separator.
            string[] paramList = requestDetails.Split(delimiter);
            if (paramList.Length > 1)
            {
                Machine = paramList[1].Trim();
                strNet = paramList[0];
            }
            else
            {
                strNet = requestDetails;
            }
            char[] delimiter2 = new char[] { '\\' };
            string[] paramList2 = strNet.Split(delimiter2);
            if (paramList2.Length > 1)
            {
                Domain = paramList2[0].Trim();
                Name = paramList2[1].Trim();
            }
            else
            {
                Name = strNet.Trim();
            }
        }
    }
}
