/*
 * The sample's window: x and y, one button per operation, and the result box that MathReceiver
 * fills. Each click sends x and y in a SOAP envelope with the button's action to the MathReceiver
 * that the form registers on start.
 */
namespace MessagingSample
{
    using System;
    using System.Windows.Forms;
    using Microsoft.Web.Services;
    using Microsoft.Web.Services.Messaging;
    using Microsoft.Web.Services.Addressing;

    public class Form1 : System.Windows.Forms.Form
    {
        public System.Windows.Forms.TextBox ResultBox;
        private System.Windows.Forms.TextBox txtX;
        private System.Windows.Forms.TextBox txtY;
        private EndpointReference mathEndpoint = new EndpointReference(new Uri("soap.tcp://localhost:8124/math"));

        static void Main()
        {
            System.Windows.Forms.Application.Run(new Form1());
        }

        public Form1()
        {
            this.txtX = new TextBox();
            this.txtY = new TextBox();
            this.ResultBox = new TextBox();
            this.txtX.Location = new System.Drawing.Point(8, 8);
            this.txtY.Location = new System.Drawing.Point(8, 36);
            this.ResultBox.Location = new System.Drawing.Point(8, 100);
            this.ResultBox.ReadOnly = true;
            this.Controls.Add(this.txtX);
            this.Controls.Add(this.txtY);
            this.Controls.Add(this.ResultBox);
            string[] operations = { "add", "sub", "mul", "div" };
            for (int i = 0; i < operations.Length; i++)
            {
                Button button = new Button();
                button.Text = operations[i];
                button.Tag = "urn:math:" + operations[i];
                button.Location = new System.Drawing.Point(8 + i * 56, 66);
                button.Size = new System.Drawing.Size(50, 24);
                button.Click += new EventHandler(this.Operation_Click);
                this.Controls.Add(button);
            }
            this.Text = "Messaging Sample";
            this.Load += new EventHandler(this.Form1_Load);
        }

        private void Form1_Load(object sender, EventArgs e)
        {
            MathReceiver receiver = new MathReceiver();
            receiver.SenderForm = this;
            SoapReceivers.Add(mathEndpoint, receiver);
        }

        private void Operation_Click(object sender, EventArgs e)
        {
            SoapEnvelope envelope = new SoapEnvelope();
            envelope.Context.Action = (string)((Button)sender).Tag;
            envelope.Body.AppendChild(envelope.CreateElement("x")).InnerText = txtX.Text;
            envelope.Body.AppendChild(envelope.CreateElement("y")).InnerText = txtY.Text;
            new SoapSender(mathEndpoint).Send(envelope);
        }
    }
}
