/*
 * Copies the reply envelope's first result element text into the form's result box.
 */
namespace MessagingSample {
    using Microsoft.Web.Services;
    using Microsoft.Web.Services.Messaging;

    public class MathResponseReceiver : SoapReceiver {
        /// <summary>
        /// Must be set before replies arrive. Replies arrive on the messaging thread, so the text
        /// box is set on the form's own thread.
        /// </summary>
        public Form1 SenderForm;
        protected override void Receive(SoapEnvelope e) {
            string text = e.SelectSingleNode("//result").InnerText;
            SenderForm.Invoke((System.Windows.Forms.MethodInvoker)delegate { SenderForm.ResultBox.Text = text; });
        }
    }
}
