/*
 * Copies the reply envelope's first result element text into the form's result box.
 */
namespace MessagingSample {
    using Microsoft.Web.Services;
    using Microsoft.Web.Services.Messaging;
    using System.Xml;

    public class MathResponseReceiver : SoapReceiver {
        /// <summary>
        /// Must be set before replies arrive.
        /// </summary>
        public Form1 SenderForm;
        protected override void Receive(SoapEnvelope e) {SenderForm.ResultBox.Text = ((XmlNode)e).SelectSingleNode("//result").InnerText;
        }
    }
}
