using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Xml.Serialization;

namespace FenveVia.ServiceZENDARIA
{
    [DebuggerStepThrough]
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "openFile", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class openFileRequest
    {
        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public string fileName;

        public openFileRequest()
        {
        }

        public openFileRequest(string fileName)
        {
            this.fileName = fileName;
        }
    }

    [DebuggerStepThrough]
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "openFileResponse", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class openFileResponse
    {
        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        [XmlElement(DataType = "base64Binary")]
        public byte[] openFileResult;

        public openFileResponse()
        {
        }

        public openFileResponse(byte[] openFileResult)
        {
            this.openFileResult = openFileResult;
        }
    }

    [DebuggerStepThrough]
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "saveFile", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class saveFileRequest
    {
        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public string fileName;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 1)]
        [XmlElement(DataType = "base64Binary")]
        public byte[] bs;

        public saveFileRequest()
        {
        }

        public saveFileRequest(string fileName, byte[] bs)
        {
            this.fileName = fileName;
            this.bs = bs;
        }
    }

    [DebuggerStepThrough]
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [EditorBrowsable(EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "saveFileResponse", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class saveFileResponse
    {
        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public bool saveFileResult;

        public saveFileResponse()
        {
        }

        public saveFileResponse(bool saveFileResult)
        {
            this.saveFileResult = saveFileResult;
        }
    }

    [DebuggerStepThrough]
    [GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public class ZENDARIASoapClient : ClientBase<ZENDARIASoap>, ZENDARIASoap
    {
        public ZENDARIASoapClient()
        {
        }

        public ZENDARIASoapClient(string endpointConfigurationName) : base(endpointConfigurationName)
        {
        }

        public ZENDARIASoapClient(string endpointConfigurationName, string remoteAddress) : base(endpointConfigurationName, remoteAddress)
        {
        }

        public ZENDARIASoapClient(string endpointConfigurationName, EndpointAddress remoteAddress) : base(endpointConfigurationName, remoteAddress)
        {
        }

        public ZENDARIASoapClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public string ForTest()
        {
            return Channel.ForTest();
        }

        public string GetKey(string comID, ref string KyHieu, ref int HID, ref string HexID, ref DateTime NgayKetThuc, ref int LANo)
        {
            return Channel.GetKey(comID, ref KyHieu, ref HID, ref HexID, ref NgayKetThuc, ref LANo);
        }

        public string[] listFile(string comID)
        {
            return Channel.listFile(comID);
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public openFileResponse ServiceZENDARIA_ZENDARIASoap_openFile(openFileRequest request)
        {
            return Channel.openFile(request);
        }

        openFileResponse ZENDARIASoap.openFile(openFileRequest request)
        {
            return this.ServiceZENDARIA_ZENDARIASoap_openFile(request);
        }

        public byte[] openFile(string fileName)
        {
            var request = new openFileRequest();
            request.fileName = fileName;
            return ((ZENDARIASoap)this).openFile(request).openFileResult;
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        public saveFileResponse saveFile(saveFileRequest request)
        {
            return Channel.saveFile(request);
        }

        public bool saveFile(string fileName, byte[] bs)
        {
            var request = new saveFileRequest();
            request.fileName = fileName;
            request.bs = bs;
            return ((ZENDARIASoap)this).saveFile(request).saveFileResult;
        }
    }
}
