// Stand-in for the FDT frame's FF H1 communication channel and the one field device behind it.
// It answers the DTM's FF H1 request XML with response XML computed from the device it holds:
// the node address, PD tag, device id and object dictionary (index to bytes) of a small data
// file (FFH1Device.xml). A request outside the connection, or to another node, gets the
// CommunicationError that a real channel gives; an index the device lacks, an FmsServiceError.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Security;
using System.Xml;
using MIDETRA.DTM.FDT.Runtime;
using MIDETRA.DTM.FDT.Runtime.Comm;

namespace FFH1Channel
{
	public class CFFH1Channel : IRTCommChannel
	{
		private const string ROOT = "<FDT xmlns=\"urn:fdt:ffh1\" xmlns:fdt=\"urn:fdt:datatypes\" xmlns:fftypes=\"urn:fdt:ffh1-types\" xmlns:fms=\"urn:fdt:fms\">";
		private const string TYPES_NS = "urn:fdt:ffh1-types";
		private const string FDT_NS = "urn:fdt:datatypes";
		// FMS error class "access" and its code "object does not exist"
		private const int ERROR_CLASS_ACCESS = 6;
		private const int ERROR_CODE_NO_OBJECT = 7;

		private readonly int m_nNodeAddress;
		private readonly string m_strPDTag;
		private readonly string m_strDeviceId;
		private readonly Dictionary<int, byte[]> m_Objects = new Dictionary<int, byte[]>();
		private string m_strCommRef = "";
		private string m_strFmsRef = "";

		/// <summary>The device of FFH1Device.xml beside the application.</summary>
		public CFFH1Channel() : this(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FFH1Device.xml")) { }

		public CFFH1Channel(string strDataFile)
		{
			XmlDocument doc = new XmlDocument();
			doc.Load(strDataFile);
			XmlElement device = doc.DocumentElement;
			m_nNodeAddress = int.Parse(device.GetAttribute("nodeAddress"), CultureInfo.InvariantCulture);
			m_strPDTag = device.GetAttribute("pdTag");
			m_strDeviceId = device.GetAttribute("deviceId");
			foreach (XmlElement obj in device.GetElementsByTagName("Object"))
				m_Objects[int.Parse(obj.GetAttribute("index"), CultureInfo.InvariantCulture)] = CRTConvStr.HexStrToByteArray(obj.GetAttribute("bytes"), false);
		}

		public string Transact(string strRequestXml)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(strRequestXml);
			XmlElement request = null;
			foreach (XmlNode node in doc.DocumentElement.ChildNodes)
				if ((request = node as XmlElement) != null)
					break;
			string strRef = request.GetAttribute("communicationReference", TYPES_NS);
			switch (request.LocalName)
			{
				case "ConnectRequest":
					m_strCommRef = Guid.NewGuid().ToString();
					m_strFmsRef = "";
					return Response("ConnectResponse", m_strCommRef, "");
				case "DisconnectRequest":
					if (!SameRef(strRef, m_strCommRef))
						return CommunicationError("NotConnected", "No connection " + strRef + ".");
					m_strCommRef = m_strFmsRef = "";
					return Response("DisconnectResponse", strRef, "");
				case "SmIdentifyRequest":
				case "FmsInitiateRequest":
					if (!SameRef(strRef, m_strCommRef))
						return CommunicationError("NotConnected", "No connection " + strRef + ".");
					string strNode = ((XmlElement)request.GetElementsByTagName("DataLinkAddress", TYPES_NS)[0]).GetAttribute("nodeId");
					if (strNode != m_nNodeAddress.ToString(CultureInfo.InvariantCulture))
						return CommunicationError("NoResponse", "No device answers at node " + strNode + ".");
					if (request.LocalName == "SmIdentifyRequest")
						return Response("SmIdentifyResponse", strRef, "<SmIdentifyResponseEntry fdt:tag=\"" + SecurityElement.Escape(m_strPDTag)
							+ "\" fftypes:devID=\"" + SecurityElement.Escape(m_strDeviceId) + "\"/>");
					m_strFmsRef = Guid.NewGuid().ToString();
					return Response("FmsInitiateResponse", m_strFmsRef, "");
				case "FmsReadRequest":
				case "FmsWriteRequest":
					if (!SameRef(strRef, m_strFmsRef))
						return CommunicationError("NotConnected", "No FMS connection " + strRef + ".");
					int nIndex = int.Parse(((XmlElement)request.GetElementsByTagName("Index", TYPES_NS)[0]).GetAttribute("index", FDT_NS), CultureInfo.InvariantCulture);
					if (!m_Objects.ContainsKey(nIndex))
						return Response("FmsServiceError", strRef, "<OdErrorType><ErrorInfo errorClass=\"" + ERROR_CLASS_ACCESS + "\" errorCode=\"" + ERROR_CODE_NO_OBJECT
							+ "\" additionalCode=\"0\" additionalDescription=\"No object at index " + nIndex + ".\"/></OdErrorType>");
					if (request.LocalName == "FmsReadRequest")
						return Response("FmsReadResponse", strRef, "<fdt:CommunicationData byteArray=\"" + CRTConvStr.ByteArrayToHexStr(m_Objects[nIndex]) + "\"/>");
					// A write only replaces the bytes in this in-memory object dictionary. It does
					// not change the data file they were loaded from, and the new value is lost
					// with the instance. It is not checked against the stored object's length. A
					// real channel sends the write over the bus to the field device.
					m_Objects[nIndex] = CRTConvStr.HexStrToByteArray(((XmlElement)request.GetElementsByTagName("CommunicationData", FDT_NS)[0]).GetAttribute("byteArray"), false);
					return Response("FmsStandardResponse", strRef, "", " responseType=\"FmsWrite\"");
				default:
					return CommunicationError("NoResponse", "No service " + request.LocalName + ".");
			}
		}

		private static bool SameRef(string strRef1, string strRef2)
		{
			return strRef2 != "" && string.Equals(strRef1, strRef2, StringComparison.OrdinalIgnoreCase);
		}

		private static string Response(string strElement, string strRef, string strContent, string strAttributes = "")
		{
			return ROOT + "<" + strElement + strAttributes + " fftypes:communicationReference=\"" + SecurityElement.Escape(strRef) + "\">" + strContent + "</" + strElement + "></FDT>";
		}

		private static string CommunicationError(string strError, string strDescription)
		{
			return ROOT + "<CommunicationError communicationError=\"" + strError + "\" description=\"" + SecurityElement.Escape(strDescription) + "\"/></FDT>";
		}
	}
}
