using System;
using System.CodeDom.Compiler;
using System.ServiceModel;
using System.Xml.Serialization;

namespace FenveVia.ServiceZENDARIA
{
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [ServiceContract(ConfigurationName = "ServiceZENDARIA.ZENDARIASoap")]
    public interface ZENDARIASoap
    {
        [OperationContract(Action = "http://tempuri.org/ForTest", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        string ForTest();

        [OperationContract(Action = "http://tempuri.org/GetKey", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        string GetKey(string comID, ref string KyHieu, ref int HID, ref string HexID, ref DateTime NgayKetThuc, ref int LANo);

        [OperationContract(Action = "http://tempuri.org/listFile", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        string[] listFile(string comID);

        [OperationContract(Action = "http://tempuri.org/openFile", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        openFileResponse openFile(openFileRequest request);

        [OperationContract(Action = "http://tempuri.org/saveFile", ReplyAction = "*")]
        [XmlSerializerFormat(SupportFaults = true)]
        saveFileResponse saveFile(saveFileRequest request);
    }
}
