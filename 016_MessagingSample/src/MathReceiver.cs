/*
 * Reads two numbers from an incoming SOAP message, applies the arithmetic its action URI names,
 * and shows the result on the sending form.
 */
namespace MessagingSample{
    using System;
    using System.Xml;
    using Microsoft.Web.Services;
    using Microsoft.Web.Services.Messaging;
    using Microsoft.Web.Services.Addressing;

    public class MathReceiver : SoapReceiver {
        public Form1 SenderForm;
        protected override void Receive(SoapEnvelope e){
            // The //x path matches the first x element anywhere in the envelope, parsed in the
            // culture-invariant XML number format.
            double x = XmlConvert.ToDouble(e.SelectSingleNode("//x").InnerText);
            double y = XmlConvert.ToDouble(e.SelectSingleNode("//y").InnerText);
            double result;
            switch(e.Context.Action){
                case "urn:math:add":
                    result = x + y;
                    break;
        
                case "urn:math:sub":
                    result = x - y;
                    break;
        
                case "urn:math:mul":
                    result = x * y;
                    break;
        
                case "urn:math:div":
                    // With doubles, dividing by zero gives Infinity or NaN instead of throwing.
                    result = x / y;
                    break;
        
                default:
                    throw new Exception("unsupported operation");
            }
            // SenderForm must be assigned before any message arrives. Messages arrive on the
            // messaging thread, so the result box is set on the form's own thread.
            SenderForm.Invoke((System.Windows.Forms.MethodInvoker)delegate { SenderForm.ResultBox.Text = result.ToString(); });
        }
    }
}
