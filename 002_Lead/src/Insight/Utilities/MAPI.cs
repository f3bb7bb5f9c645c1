using System;
using System.Resources;

namespace Insight.Utilities
{
    /// <summary>
    /// Simple MAPI mail with attachments. Declaration only until L6.
    /// </summary>
    public class MAPI
    {
        public MAPI(ResourceManager resourceManager) { throw new NotImplementedException("L6: MAPI"); }
        public void AddAttachment(string fileName) { throw new NotImplementedException("L6: MAPI.AddAttachment"); }
        public void SendMailPopup(string subject, string body) { throw new NotImplementedException("L6: MAPI.SendMailPopup"); }
    }
}
