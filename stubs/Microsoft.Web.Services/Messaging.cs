/*
 * Stand-in for the SOAP messaging library Microsoft.Web.Services (016_MessagingSample): only what
 * the sample calls. A SoapEnvelope is an XML document with a header carrying the action and a body;
 * SoapReceivers.Add listens for an address soap.tcp://host:port/path on this machine, and
 * SoapSender.Send writes the envelope there over TCP, so the receiver gets a parsed copy.
 * A receiver is called on the listening thread, not on the window's; what it throws is reported
 * on standard error and dropped, as a fault would be.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml;
using Microsoft.Web.Services.Addressing;

namespace Microsoft.Web.Services
{
	public class SoapContext
	{
		public string Action;
	}

	public class SoapEnvelope : XmlDocument
	{
		public const string Namespace = "http://schemas.xmlsoap.org/soap/envelope/";
		public readonly SoapContext Context = new SoapContext();

		public SoapEnvelope()
		{
			LoadXml("<soap:Envelope xmlns:soap=\"" + Namespace + "\"><soap:Header /><soap:Body /></soap:Envelope>");
		}

		public XmlElement Body
		{
			get { return (XmlElement)DocumentElement.GetElementsByTagName("Body", Namespace)[0]; }
		}

		internal XmlElement Header
		{
			get { return (XmlElement)DocumentElement.GetElementsByTagName("Header", Namespace)[0]; }
		}
	}
}

namespace Microsoft.Web.Services.Addressing
{
	public class EndpointReference
	{
		public readonly Uri Address;

		public EndpointReference(Uri address)
		{
			Address = address;
		}
	}
}

namespace Microsoft.Web.Services.Messaging
{
	public abstract class SoapReceiver
	{
		protected abstract void Receive(SoapEnvelope envelope);

		internal void Deliver(SoapEnvelope envelope)
		{
			try
			{
				Receive(envelope);
			}
			catch (Exception ex)
			{
				Console.Error.WriteLine("SOAP fault: " + ex.Message);
			}
		}
	}

	public static class SoapReceivers
	{
		public static void Add(EndpointReference endpoint, SoapReceiver receiver)
		{
			var listener = new TcpListener(IPAddress.Loopback, endpoint.Address.Port);
			listener.Start();
			var thread = new Thread(() =>
			{
				while (true)
				{
					var envelope = new SoapEnvelope();
					using (var client = listener.AcceptTcpClient())
						envelope.Load(client.GetStream());
					var action = envelope.Header.SelectSingleNode("Action");
					envelope.Context.Action = action == null ? null : action.InnerText;
					receiver.Deliver(envelope);
				}
			});
			thread.IsBackground = true;
			thread.Start();
		}
	}

	public class SoapSender
	{
		readonly EndpointReference destination;

		public SoapSender(EndpointReference destination)
		{
			this.destination = destination;
		}

		public void Send(SoapEnvelope envelope)
		{
			var header = envelope.Header;
			foreach (XmlNode old in header.SelectNodes("Action"))
				header.RemoveChild(old);
			header.AppendChild(envelope.CreateElement("Action")).InnerText = envelope.Context.Action;
			using (var client = new TcpClient(destination.Address.Host, destination.Address.Port))
			{
				var bytes = Encoding.UTF8.GetBytes(envelope.OuterXml);
				client.GetStream().Write(bytes, 0, bytes.Length);
			}
		}
	}
}
