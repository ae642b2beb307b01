/*
 * Wraps an external licence component (License, created as LicenseClass) that reports which
 * MailToFile edition IName and RCode unlock and whether that licence has an end date. oLicense
 * creates the component on first use and keeps it in m_License for all later calls. Each call into
 * the component first clears the last error. If the component throws, the wrapper stores "HResult:
 * Message" for ErrorMsg and returns a fallback value instead of rethrowing. The indexer joins the
 * edition answer and the end-date properties into one display string, while the enums give most
 * editions and related licence kinds a bit value of their own.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using M2FExternal;

namespace M2FRoutines
{
    public class M2FLicense
    {
        /// <summary>
        /// Each Verify_Bit is a single power of two, and Verify_Bit_Sum is their total: 4096 + 128
        /// + 131072 + 8 + 4 + 2 = 135310. Non_Bit_5 and Non_Bit_6 (0 and 1) are not in that sum.
        /// </summary>
        private const long Verify_Bit_1 = 4096L;
        private const long Verify_Bit_2 = 128L;
        private const long Verify_Bit_3 = 131072L;
        private const long Verify_Bit_4 = 8L;
        private const long Verify_Bit_5 = 4L;
        private const long Verify_Bit_6 = 2L;
        private const long Non_Bit_5 = 0L;
        private const long Non_Bit_6 = 1L;
        private const long Verify_Bit_Sum = 135310L;

        /// <summary>
        /// These are the edition codes the component's GetMailToFileLicense returns. Vriend is 0,
        /// Relatie is 1 and the others are distinct bits. The MTFLic_ names, HTMTShareware and
        /// CocoSec are aliases with the same values, so a switch can list only one name per value.
        /// </summary>
        public enum TMailToFileLicense
        {
            TMailToFileDemo = (int)Verify_Bit_1,
            TMailToFileEasyWare = (int)Verify_Bit_2,
            TMailToFileFull = (int)Verify_Bit_3,
            TMailToFileDocMan = (int)Verify_Bit_4,
            TMailToFileVriend = (int)Non_Bit_5,
            TMailToFileRelatie = (int)Non_Bit_6,
            TMailToFileEasy = (int)Verify_Bit_5,
            TMailToFileSaveAs = (int)Verify_Bit_6,
            // The names the add-in (004) uses for the same editions.
            MTFLic_DEMO = TMailToFileDemo,
            MTFLic_EASYWARE = TMailToFileEasyWare,
            MTFLic_FULL = TMailToFileFull,
            MTFLic_DOCMAN = TMailToFileDocMan,
            MTFLic_Free = TMailToFileVriend,
            MTFLic_ClientReference = TMailToFileRelatie,
            MTFLic_EASY = TMailToFileEasy,
            MTFLic_SaveAs = TMailToFileSaveAs,
            // Editions of the other packagings that the add-in compares with. HTMTShareware is
            // the Demo edition (its limits test 2^12) and CocoSec is EasyWare; the licence
            // component answers none of the others for MailToFile, so each has a value of its own.
            XLFullVersion = 16,
            XLMTFTrial = 32,
            XLVNTrial = 64,
            HTMTShareware = TMailToFileDemo,
            HTMTLite = 512,
            HTMTOLLite = 1024,
            CocoSec = TMailToFileEasyWare
        }

        /// <summary>
        /// Created lazily by oLicense and reused for the life of this object.
        /// </summary>
        private License m_License;
        /// <summary>
        /// Holds "HResult: Message" from the last failure, and ErrorMsg reads it.
        /// </summary>
        private string m_ErrorMsg;

        public M2FLicense()
        {
            m_License = null;
            m_ErrorMsg = "";
        }

        private void ClearErr()
        {
            m_ErrorMsg = "";
        }

        public string ErrorMsg()
        {
            return m_ErrorMsg;
        }

        /// <summary>
        /// Returns true when the component could be created, and also caches the instance so later
        /// calls skip creation.
        /// </summary>
        public bool Init()
        {
            var result = false;

            result = (oLicense() != null);

            return result;
        }

        /// <summary>
        /// Returns the component's edition code, or -1 when any step throws. IName is passed by
        /// ref, but any change the component makes stays in this method's own copy of the
        /// parameter.
        /// </summary>
        public long GetMailToFileLicense(string IName, string RCode)
        {
            var result = 0L;
            try
            {
                ClearErr();

                result = (int)oLicense().GetMailToFileLicense(ref IName, RCode);
            }
            catch (Exception ERR)
            {
                var error = ERR;
                m_ErrorMsg = error.HResult + ": " + error.Message;
                result = -1;
            }

            return result;
        }

        public string SetMailToFileLicense(string IName, string ICode)
        {
            var result = "";
            try
            {
                ClearErr();

                result = oLicense().SetMailToFileLicense(ref IName, ref ICode);
            }
            catch (Exception ERR)
            {
                var error = ERR;
                m_ErrorMsg = error.HResult + ": " + error.Message;
                result = "";
            }

            return result;
        }

        /// <summary>
        /// Returns -1 on failure, which no real year equals.
        /// </summary>
        public short ExpiryYear()
        {
            var result = default(short);
            try
            {
                ClearErr();

                result = oLicense().ExpiryYear;
            }
            catch (Exception ERR)
            {
                var error = ERR;
                m_ErrorMsg = error.HResult + ": " + error.Message;
                result = -1;
            }

            return result;
        }

        /// <summary>
        /// On failure this returns the current time, so only ErrorMsg tells a failure apart from a
        /// licence that ends now.
        /// </summary>
        public DateTime ExpiryDate()
        {
            var result = new DateTime();
            try
            {
                ClearErr();

                result = oLicense().ExpiryDate;
            }
            catch (Exception ERR)
            {
                var error = ERR;
                m_ErrorMsg = error.HResult + ": " + error.Message;
                result = DateAndTime.Now;
            }

            return result;
        }

        /// <summary>
        /// Returns false on failure, the same answer as a licence that hasn't expired.
        /// </summary>
        public bool HasExpired()
        {
            var result = false;
            try
            {
                ClearErr();

                result = oLicense().HasExpired;
            }
            catch (Exception ERR)
            {
                var error = ERR;
                m_ErrorMsg = error.HResult + ": " + error.Message;
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Returns false on failure, the same answer as a licence with no end date.
        /// </summary>
        public bool HasEndDate()
        {
            var result = false;
            try
            {
                ClearErr();

                result = oLicense().HasEndDate;
            }
            catch (Exception ERR)
            {
                var error = ERR;
                m_ErrorMsg = error.HResult + ": " + error.Message;
                result = false;
            }

            return result;
        }

        /// <summary>
        /// IndexerName gives this indexer the metadata name MailToFileLicenseToString instead of
        /// Item, and callers in other languages use that name.
        /// </summary>
        [IndexerName("MailToFileLicenseToString")]
        public string this[string IName, string RCode, string UntilString, string SinceString]
        {
            get
            {
                ClearErr();
                var result = "";
                try
                {
                    // A -1 from a failed lookup matches none of the cases below, and neither do
                    // the EasyWare, DocMan, Vriend and Relatie codes. All of these give
                    // "MailToFile Demo [error]".
                    var license = (TMailToFileLicense)checked((int)GetMailToFileLicense(IName, RCode));
                    switch (license)
                    {
                        case TMailToFileLicense.TMailToFileFull:
                            {
                                result = "MailToFile Full"; break;
                            }
                        case TMailToFileLicense.TMailToFileEasy:
                            {
                                result = "MailToFile Easy"; break;
                            }
                        case TMailToFileLicense.TMailToFileSaveAs:
                            {
                                result = "MailToFile SaveAs"; break;
                            }
                        case TMailToFileLicense.TMailToFileDemo:
                            {
                                result = "MailToFile Demo"; break;
                            }
                        default:
                            {
                                result = "MailToFile Demo [error]"; break;
                            }
                    }

                    // Each oLicense call clears ErrorMsg, so any message left by the lookup above
                    // is gone after this line. For example, Full with a later end date and
                    // UntilString "until" gives "MailToFile Full (until <date>)", with the date in
                    // the current culture's format. Once that date has passed and HasExpired is
                    // true, SinceString is used instead, and with no end date nothing is added.
                    if (oLicense().HasEndDate)
                    {
                        if (DateTime.Compare(oLicense().ExpiryDate, DateAndTime.Now) > 0)
                        {
                            result += " (" + UntilString + " " + oLicense().ExpiryDate + ")";
                        } else if (oLicense().HasExpired)
                        {
                            result += " (" + SinceString + " " + oLicense().ExpiryDate + ")";
                        }
                    }

                }
                catch (Exception ERR)
                {
                    var error = ERR;
                    m_ErrorMsg = error.HResult + ": " + error.Message;
                    result = "[Error]";
                }

                return result;
            }
        }

        /// <summary>
        /// If creation throws, this returns null and leaves m_License null, so the next call tries
        /// again. The caller's member access on null then throws, and the caller's catch replaces
        /// this message with its own.
        /// </summary>
        private License oLicense()
        {
            License result = null;
            try
            {
                ClearErr();

                if (m_License == null)
                {
                    m_License = new LicenseClass();
                }

                result = m_License;
            }
            catch (Exception ERR)
            {
                var error = ERR;
                m_ErrorMsg = error.HResult + ": " + error.Message;
                result = null;
            }

            return result;
        }
    } // M2FLicense

    // Licence kinds of other products that the add-in compares with M2FLicense's answer
    // (REG.MailToFileLicense); none is an edition of TMailToFileLicense, so none is ever answered.
    public enum CgLicType { Corporate = 8192, Advanced = 16384, SingleUser = 32768, Developer = 65536 }
    /// <summary>
    /// Together with CgLicType above (2^13 to 2^16), these values sit above the edition bits:
    /// LicType uses 2^18 to 2^21, LicenseType uses 2^22, 2^23 and 2^25, and ulLicType uses 2^26.
    /// Only Tryout shares a value, which is Demo's 4096.
    /// </summary>
    public enum LicType { LtdEdition = 262144, FullVersion = 524288, Personal = 1048576, Expired = 2097152 }
    // But Tryout, the Demo edition: the drag-and-drop pad caps it as the add-in caps Demo.
    public enum LicenseType { Registered = 4194304, Freeware = 8388608, Tryout = (int)M2FLicense.TMailToFileLicense.TMailToFileDemo, OEM = 33554432 }
    /// <summary>
    /// 67108864 is 2^26.
    /// </summary>
    public enum ulLicType { StyleToolsOnly = 67108864 }
}
