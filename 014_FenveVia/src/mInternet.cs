/*
 * Decides how the program is licensed by contacting web and SOAP services, and records the outcome
 * in the shared mThongTinPB fields. DetectInternetMode asks a web endpoint for a trial end time,
 * CheckKeyOnline revalidates a key record kept in a local file, and CheckKeyLAN asks the SOAP
 * service for a network key. CallServerToValidKey sits between the online key checks and the
 * server. The server's reply either reports an error or replaces the local key record, and when
 * offline the method allows a grace period based on the last check time.
 */
using System;
using System.Linq;
using System.IO;
using Microsoft.VisualBasic;
using System.Collections.Specialized;
using System.Net;
using FenveVia.ServiceZENDARIA;
using Newtonsoft.Json;
using BrameNix;

namespace FenveVia
{
    public static class mInternet
    {
        public static bool DetectInternetMode(string comID)
        {
            return _DetectInternetMode(comID);
        }

        private static bool _DetectInternetMode(string comID)
        {
            try
            {

                // Any failure is caught below and returns false, including network errors and a
                // 14-character reply that does not parse.
                if (!ZentaLio.IsNetworkAvailable) {
                    return false;
                }

                string urlAddress = ConstDefinition.DataETAvn + "getData/checkTryOnline/" + comID;
                WebClient client = new WebClient();
                client.Encoding = System.Text.Encoding.UTF8;
                string rs = client.DownloadString(urlAddress);

                // A "MsgBox:" reply is shown with its [NewLine] markers turned into line breaks,
                // and it counts as success without setting any dates.
                if (rs != "" && rs.StartsWith("MsgBox:"))
                {
                    Interaction.MsgBox(rs.Substring("MsgBox".Length + 1).Replace("[NewLine]", Constants.vbCrLf), MsgBoxStyle.Information, "Ultimate Online");
                    return true;
                }

                // A 14-character reply is read as an end time in yyyyMMddHHmmss form. It becomes
                // NgayKetThuc, with the start set to now and KyHieu set to "UO"; any other reply
                // returns false.
                if (rs.Length == 14)
                {
                    mThongTinPB.NgayKetThuc = DateTime.ParseExact(rs, "yyyyMMddHHmmss", System.Globalization.DateTimeFormatInfo.InvariantInfo);
                    mThongTinPB.KyHieu = "UO";
                    mThongTinPB.NgayBatDau = DateAndTime.Now;
                    return true;
                }
            }
            catch (Exception)
            {
                return false;
            }

            return false;
        }

        /// <summary>
        /// Posts the registration form fields and returns the raw reply text; unlike CallServer,
        /// network errors are not caught here.
        /// </summary>
        public static string RegisterOnlineMode(string comID, string comName, string name, string phone, string email, string company, string address, string note)
        {
            string lsResponse = "";
            var collection = new NameValueCollection();
            collection.Add("comID", comID);
            collection.Add("comName", comName);
            collection.Add("name", name);
            collection.Add("phone", phone);
            collection.Add("email", email);
            collection.Add("company", company);
            collection.Add("address", address);
            collection.Add("note", note);

            using (var client = new WebClient())
            {
                string url = ConstDefinition.DataETAvn + "postData/khachHangTN/";
                byte[] response = client.UploadValues(url, "POST", collection);
                lsResponse = new System.Text.UTF8Encoding().GetString(response);

            }
            return lsResponse;
        }


        /// <summary>
        /// No check time is passed, so an attempt without a server reply returns the message asking
        /// for an internet connection instead of "OK".
        /// </summary>
        public static string RegisterKeyOnline(string comID, string cusKey)
        {
            return CallServerToValidKey(comID, cusKey);
        }







        public static bool CheckKeyOnline(string comID)
        {
            if (File.Exists(ZentaLio.PathRoot() + "ETA\\we48e12I.dll"))
            {
                // The key file holds base64 text of gzip data whose UTF-8 content is a JSON
                // CustomerKey, matching what CallServerToValidKey stores from the server's reply.
                string rawData = File.ReadAllText(ZentaLio.PathRoot() + "ETA\\we48e12I.dll");

                if (String.IsNullOrEmpty(rawData))
                    return false;

                try
                {
                    byte[] rawDataByte = mGZip.UnZIP(Convert.FromBase64String(rawData));
                    rawData = System.Text.Encoding.UTF8.GetString(rawDataByte);
                }
                catch (Exception)
                {
                    return false;
                }

                // Malformed JSON throws from here, because this call is outside the try.
                CustomerKey cusKeyObj = JsonConvert.DeserializeObject<CustomerKey>(rawData);

                if (cusKeyObj != null)
                {
                    string val = CallServerToValidKey(comID, cusKeyObj.CusKey, cusKeyObj.CheckDtime);

                    if (String.Compare(val, "OK") == 0)
                    {
                        // The dates are stored before the expiry test, so they stay set even when
                        // the method returns false. The test compares dates only, so a key ending
                        // on the day of its last check still passes.
                        mThongTinPB.NgayKetThuc = cusKeyObj.EndDtime;
                        mThongTinPB.NgayBatDau = cusKeyObj.StartDtime;

                        if (DateTime.Compare(cusKeyObj.EndDtime.Date, cusKeyObj.CheckDtime.Date) < 0)
                            return false;

                        mThongTinPB.KyHieu = "PO";
                        mThongTinPB.SoftKey = cusKeyObj.CusKey;

                        return true;
                    }
                    else
                    {
                        Interaction.MsgBox(val.Replace(".", Constants.vbCrLf), MsgBoxStyle.Exclamation);
                        return false;
                    }
                }

            }

            return false;
        }


        /// <summary>
        /// Returns "OK" or a message for the user. With no reply, a default checkDtime means there
        /// was no earlier check and fails. A stored check up to three days old is accepted: for a
        /// check two days ago, AddDays(3) lands tomorrow, not before now, so the result is "OK".
        /// </summary>
        private static string CallServerToValidKey(string comID, string cusKey, DateTime checkDtime = new DateTime())
        {
            string errsCheck = CallServer(comID, cusKey);


            if (String.IsNullOrEmpty(errsCheck))
            {
                if (DateTime.Compare(checkDtime, new DateTime()) == 0)
                {
                    return "Bạn cần kết nối internet. Hoặc xin gọi tới số 0200 000 0000 - 0900 000 000";
                }
                if (DateTime.Compare(checkDtime.AddDays(3), DateAndTime.Now) < 0)
                {
                    return "Bạn cần kết nối internet!";
                }
            }
            else if ((errsCheck.Contains("error:")))
            {
                // Removes the first seven characters, which drops the "error: " prefix when the
                // reply begins with it.
                return errsCheck.Substring("error: ".Length);
            }
            else
            {
                // Any other reply is stored as the new key record that CheckKeyOnline later
                // decodes.
                File.WriteAllText(ZentaLio.PathRoot() + "ETA\\we48e12I.dll", errsCheck);
            }

            return "OK";
        }



        private static string CallServer(string comID, string cusKey)
        {
            // Returns an empty string when the network is unavailable or any error occurs, and
            // CallServerToValidKey treats that as being offline.
            string result = "";
            try
            {
                if (!ZentaLio.IsNetworkAvailable)
                    return result;


                var collection = new NameValueCollection();
                collection.Add("comID", comID);
                collection.Add("cusKey", cusKey);

                using (var client = new WebClient())
                {
                    string url = ConstDefinition.DataETAvn + "postData/registerKey/";
                    byte[] response = client.UploadValues(url, "POST", collection);
                    result = new System.Text.UTF8Encoding().GetString(response);
                }
            }
            catch (Exception)
            {
            }

            return result;
        }

        // Kiểm tra với khóa mạng
        public static bool CheckKeyLAN(string comID)
        {
            // GetKey fills KyHieu, HID and NgayKetThuc in mThongTinPB by reference. If
            // RenreDex.exe.config is missing from the application path, the check returns false
            // before any call.
            if (!File.Exists(ZentaLio.PathApp() + "RenreDex.exe.config"))
                return false;

            var ETAService = new ZENDARIASoapClient();
            string XmlRegData = "";
            int HIDcheckMax = default(int);
            string result = "";


            try
            {
                result = ETAService.GetKey(comID, ref mThongTinPB.KyHieu, ref mThongTinPB.HID, ref XmlRegData, ref mThongTinPB.NgayKetThuc, ref HIDcheckMax);
            }
            catch (Exception ex)
            {
                // Connection failures are rethrown with a connection message followed by the
                // original text.
                throw new Exception("Không thể kết nối tới server " + Environment.NewLine + ex.Message);
            }


            if ("OK" == result)
            {
                // An end date earlier than the value from mFriends.LastWriteTime_RenreDex() resets
                // the shared fields to "Free" and HID 0 before throwing.
                if (DateTime.Compare(mThongTinPB.NgayKetThuc, mFriends.LastWriteTime_RenreDex()) < 0)
                {
                    mThongTinPB.KyHieu = "Free";
                    mThongTinPB.HID = 0;
                    throw new Exception("Khóa cứng hết hạn: " + BrameNix.DateTime.mDateTime.FixDateTime(mThongTinPB.NgayKetThuc));
                }

                return true;
            }
            else if ("Full" == result)
                throw new Exception("Vượt quá số máy được cấp, chỉ được sử dụng tối đa " + HIDcheckMax + " máy");
            else
                return false;
        }

        public static string[] GetListFile(string comID)
        {
            // Service errors are not caught, so they reach the caller.
            var ETAService = new ZENDARIASoapClient();
            return ETAService.listFile(comID);
        }
    }
}
