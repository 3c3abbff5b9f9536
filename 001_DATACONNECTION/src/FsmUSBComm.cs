/*
 * Wraps one shared UsbFsm12ServerClass driver in static helpers that send text commands, fixed
 * PCUG command blocks and binary payloads to the device and read its replies. Driver attach and
 * detach reports are marshalled to the window thread. After an attach, a one-shot timer waits and
 * then probes the device to choose between upgrade (PCUG) mode and normal mode, and the matching
 * attach delegate is raised. Most helpers hold the shared USB lock across a send and its receive,
 * so two locked exchanges cannot interleave. Most bool results mean failure when true. Initialize
 * must run before the other members, since the helpers dereference the server it creates.
 */
using System;
using System.Collections;
using System.Text;
using System.Windows.Forms;
using System.Threading;

namespace DATACONNECTION
{
    /*
     * shared and use for usb communication
     * 
     */
    internal static class FsmUSBComm
    {
        /// <summary>
        /// Attach probing waits 500 ms after the driver reports a device, then resets and queries
        /// it.
        /// </summary>
        private const int USB_ATTACH_WAIT_INTERVAL = 500;
        /// <summary>
        /// Loaded into attachRetryCount on each attach.
        /// </summary>
        private const int USB_ATTACH_MAX_RETRY_COUNT = 4;
        /// <summary>
        /// RequestUpgradeMode sleeps 500 ms before each probe; with a count of 5 its do/while makes
        /// up to six probes, with i running from 5 down to 0.
        /// </summary>
        private const int MODE_CHANGE_WAIT_INTERVAL = 500;
        private const int MODE_CHANGE_MAX_RETRY_COUNT = 5;
        /// <summary>
        /// Timeout in ms for exchanges given none of their own; SendTextAndReceiveText and
        /// SendTextAndReceiveFlexibleBinary also always use it for their send half.
        /// </summary>
        private const int USB_DEFAULT_TIMEOUT = 1000;

        /// <summary>
        /// Created by Initialize and null until then.
        /// </summary>
        private static UsbFsm12ServerClass UsbServer_;
        private static int attachRetryCount;
        /// <summary>
        /// Written only by RaiseAttachAndDetachEvent, so it tracks the last attach or detach raised
        /// through it rather than the raw driver report.
        /// </summary>
        private static bool isAttached_;

        /// <summary>
        /// These must be assigned before a device attaches, because they are invoked without null
        /// checks; AttachUsbFirst handles a normal-mode attach, and the other two receive true for
        /// attach and false for detach.
        /// </summary>
        public static DelUsbAttach AttachUsbOnNormalMode;
        public static DelUsbAttach AttachUsbOnPcugMode;
        public static DelUsbAttach AttachUsbFirst;
        public static DelUsbTransfer transferUSB;
        /// <summary>
        /// Both are read once inside Initialize and added to the driver events, so they must be
        /// assigned before Initialize; reassigning them later does not change the subscription.
        /// </summary>
        public static UsbFsm12ServerClass.ImageReceivedEventHandler imageReceived;
        public static EventHandler liveVideoTerminated;

        #region lock
        /// <summary>
        /// Set by the attach probe and by RequestUpgradeMode; it chooses which attach delegate
        /// RaiseAttachAndDetachEvent and Uninitialize call.
        /// </summary>
        private static bool isUpgradeMode_ = false;
        private static readonly object UsbLock_ = new object();
        private static readonly object attachLock_ = new object();
        private static readonly object transferLock = new object();
        #endregion

        #region Variables for Transfer Lock
        private static readonly object readyLock = new object();
        private static bool isReady_;
        #endregion

        private static bool isVideoOn_ = false;
        #region usb property

        public static UsbFsm12ServerClass UsbServer
        {
            get
            {
                return UsbServer_;
            }
        }

        public static bool isAttached
        {
            get
            {
                return isAttached_;
            }
        }

        public static bool isUpgradeMode
        {
            get
            {
                return isUpgradeMode_;
            }
        }

        /// <summary>
        /// Every acquisition through this property sleeps 10 ms first, so each locked USB helper
        /// costs that much before it even waits for the lock.
        /// </summary>
        private static object UsbLock
        {
            get
            {
                Thread.Sleep(10);
                return UsbLock_;
            }
        }

        /// <summary>
        /// True between StartTransfer and EndTransfer; the key object carries no data, and only
        /// whether it is non-null matters.
        /// </summary>
        public static bool isBusy
        {
            get
            {
                return keyObject_ == null ? false : true;
            }
        }

        public static bool isAvailable
        {
            get
            {
                return isAttached && !isBusy;
            }
        }

        /// <summary>
        /// Guarded by its own lock, separate from the USB lock, so reading or writing it never
        /// waits on a USB exchange.
        /// </summary>
        public static bool isReady
        {
            get
            {
                lock (readyLock)
                {
                    return isReady_;
                }
            }
            set
            {
                lock (readyLock)
                {
                    isReady_ = value;
                }
            }
        }

        public static bool isVideoOn
        {
            get
            {
                return isVideoOn_;
            }
            // Only a false-to-true change starts video and only a true-to-false change stops it,
            // so setting the same value twice sends nothing to the driver.
            set
            {
                if (!isVideoOn_ && value == true)
                {
                    UsbServer.StartVideo();
                }
                else if (isVideoOn && !value)
                {
                    UsbServer.StopVideo();
                }

                isVideoOn_ = value;
            }
        }
        #endregion

        /// <summary>
        /// handle must belong to a Control, since Control.FromHandle supplies the target for
        /// BeginInvoke below.
        /// </summary>
        public static void Initialize(IntPtr handle)
        {
            UsbServer_ = new UsbFsm12ServerClass(handle);
            // The driver reports from its own thread; the timers and handlers belong to the window's.
            Control owner = Control.FromHandle(handle);
            // BeginInvoke queues the handlers on the window thread and returns at once, so the
            // driver's thread does not wait for the probe.
            UsbServer.Attached += (sender, e) => owner.BeginInvoke(new EventHandler(Usb_Attached), sender, e);
            UsbServer.Detached += (sender, e) => owner.BeginInvoke(new EventHandler(Usb_Detached), sender, e);
            UsbServer.ImageReceived += imageReceived;
            UsbServer.LiveVideoTerminated += liveVideoTerminated;
            usbAttachTimer_.Interval = USB_ATTACH_WAIT_INTERVAL;
            usbAttachTimer_.Tick += new System.EventHandler(usbAttachTimer_Tick);
        }

        /// <summary>
        /// Probing is deferred to the timer tick rather than done inside the driver event.
        /// </summary>
        private static void Usb_Attached(object sender, EventArgs e)
        {
            attachRetryCount = USB_ATTACH_MAX_RETRY_COUNT;
            usbAttachTimer_.Start();
        }

        private static void usbAttachTimer_Tick(object sender, EventArgs e)
        {
            // Stopping first makes the timer fire once per attach.
            usbAttachTimer_.Stop();
            ResetConnection();
            // In upgrade mode the PCUG attach is raised here; otherwise AttachUsbFirst takes over
            // the normal-mode setup, and isAttached is not changed by this handler.
            isUpgradeMode_ = CheckUpgradeMode();
            if (isUpgradeMode_)
            {
                RaiseAttachAndDetachEvent(true);
            }
            else
            {
                AttachUsbFirst(true);
            }
        }

        /// <summary>
        /// Stopping the timer drops a probe that is still pending from a recent attach.
        /// </summary>
        private static void Usb_Detached(object sender, EventArgs e)
        {
            usbAttachTimer_.Stop();
            RaiseAttachAndDetachEvent(false);
        }

        public static void RaiseAttachAndDetachEvent(bool isAttached)
        {
            isAttached_ = isAttached;
            if (isUpgradeMode_)
            {
                AttachUsbOnPcugMode(isAttached);
            }
            else
            {
                AttachUsbOnNormalMode(isAttached);
            }
        }

        public static void ResetConnection()
        {
            lock (UsbLock)
            {
                UsbServer.ResetDevice();
            }
        }

        /// <summary>
        /// Returns true only when the device answers the upgrade-mode command with an 8-byte block
        /// whose byte 6 is zero; it then also reads the firmware version and stores it through
        /// VersionManager. A failed send clears the driver buffer and counts as normal mode, and so
        /// does a short reply or a non-zero status.
        /// </summary>
        private static bool CheckUpgradeMode()
        {
            if (SendPcugCommand(FsmPCUGConst.COMMAND_UPGRADE_MODE))
            {
                UsbServer.Clear();
                return false;
            }
            byte[] PcugAckBytes;
            if (ReceiveFixedBinary(out PcugAckBytes, 8))
            {
                return false;
            }

            if (!PcugAckBytes[6].Equals((byte)0))
            {
                return false;
            }

            string firmwareVersion = RequestInformationOnUpgradeMode(FsmPCUGConst.COMMAND_FOR_VERSION);
            VersionManager.SetCurrentFirmwareVersion(firmwareVersion);

            return true;
        }

        /// <summary>
        /// Returns true on failure. A device already in upgrade mode makes this a no-op that
        /// returns false. Otherwise "?PCUG" must be acknowledged, and then the device is reset and
        /// probed up to six times, 500 ms apart. The first successful probe switches the mode and
        /// raises a normal-mode detach followed by a PCUG attach.
        /// </summary>
        public static bool RequestUpgradeMode()
        {
            if (isUpgradeMode)
            {
                return false;
            }
            if (SendTextAndReceiveResponse("?PCUG"))
            {
                return true;
            }
            int i = MODE_CHANGE_MAX_RETRY_COUNT;
            do
            {
                System.Threading.Thread.Sleep(MODE_CHANGE_WAIT_INTERVAL);
                ResetConnection();

                if (CheckUpgradeMode())
                {
                    break;
                }
            } while (--i >= 0);

            // i only falls below zero when the loop ends without a break: after the failed probe
            // at i = 0, --i leaves -1.
            if (i < 0)
            {
                return true;
            }
            isUpgradeMode_ = true;
            AttachUsbOnNormalMode(false);
            AttachUsbOnPcugMode(true);
            return false;
        }

        /// <summary>
        /// Returns true on failure, with the array left null. Upgrade mode yields two entries,
        /// model name then version; normal mode yields four, in the order of the requested keys.
        /// </summary>
        public static bool RequestSplicerInformation(out string[] splicerInformation)
        {
            splicerInformation = null;
            ResetConnection();
            if (isUpgradeMode)
            {
                string modelName = RequestInformationOnUpgradeMode(FsmPCUGConst.COMMAND_FOR_MODELNAME);
                string version = RequestInformationOnUpgradeMode(FsmPCUGConst.COMMAND_FOR_VERSION);
                if (modelName == null || version == null)
                {
                    splicerInformation = null;
                }
                else
                {
                    splicerInformation = new string[] { modelName, version };
                }
            }
            else
            {
                splicerInformation = RequestSplicerOnNormalMode(new string[] { "MODELNAME", "FIRMVER", "SERNUM", "LICENSEDAREA" });
            }

            return splicerInformation == null ? true : false;
        }

        public static string RequestInformationOnUpgradeMode(byte commnad)
        {
            if (SendPcugCommand(commnad))
            {
                return null;
            }
            byte[] responseBytes;
            if (ReceiveFixedBinary(out responseBytes, FsmPCUGConst.INFORMATION_LENGTH))
            {
                return null;
            }
            // The fixed-length block is padded with NUL bytes, and removing every one of them
            // leaves only the text.
            return Encoding.ASCII.GetString(responseBytes).Replace("\0", "");
        }

        /// <summary>
        /// Sends "=INF|KEY1|KEY2..." and expects "=INF|KEY1=v1|KEY2=v2...". For keys A and B, the
        /// reply "=INF|A=1|B=2" gives ["1","2"]. A reply with a different field count or a
        /// different first field gives null. Values are matched by position, and Replace removes
        /// "KEY=" wherever it appears in the field.
        /// </summary>
        public static string[] RequestSplicerOnNormalMode(string[] parameters)
        {
            string command = "=INF";
            foreach (string parameter in parameters)
            {
                command += "|" + parameter;
            }

            string response = SendTextAndReceiveText(command, USB_DEFAULT_TIMEOUT);
            if (response == null || response == "")
            {
                return null;
            }

            string[] responseFields = response.Split(new char[] { '|' });
            if (!responseFields[0].Equals("=INF"))
            {
                return null;
            }

            if (!responseFields.Length.Equals(parameters.Length + 1))
            {
                return null;
            }

            ArrayList values = new ArrayList();

            for (int i = 0; i < parameters.Length; i++)
            {
                values.Add(responseFields[i + 1].Replace(parameters[i] + "=", ""));
            }

            return (string[])values.ToArray(typeof(string));
        }
        private static object keyObject_;
        private static void ResetPipe()
        {
            System.Threading.Thread.Sleep(100);
        }
        /// <summary>
        /// Returns true if a transfer is already marked; otherwise it marks one and returns false.
        /// EndTransfer always clears the mark and returns false.
        /// </summary>
        public static bool StartTransfer()
        {
            if (keyObject_ != null)
            {
                return true;
            }
            keyObject_ = new object();
            return false;
        }

        public static bool EndTransfer()
        {
            keyObject_ = null;
            return false;
        }

        public static bool CheckTransfer()
        {
            return keyObject_ != null ? true : false;
        }

        public static void Uninitialize()
        {
            if (isAttached)
            {
                if (isUpgradeMode)
                {
                    AttachUsbOnPcugMode(false);
                }
                else
                {
                    AttachUsbOnNormalMode(false);
                }
            }
            lock (UsbLock)
            {
                UsbServer_.UninitDriver();
            }
        }

        public static void ClearBuffer()
        {
            lock (UsbLock)
            {
                UsbServer_.Clear();
            }
        }

        /// <summary>
        /// Returns true when the driver reports a non-zero result.
        /// </summary>
        public static bool SendBinary(byte[] binary, int timeout)
        {
            int sendResult;
            lock (UsbLock)
            {
                sendResult = UsbServer_.SendBinary(ref binary, binary.Length, timeout);
            }
            return !sendResult.Equals(0);
        }

        /// <summary>
        /// Returns true on failure, meaning no data or a block of any length other than the one
        /// requested; on success binary holds exactly length bytes.
        /// </summary>
        public static bool ReceiveFixedBinary(out byte[] binary, int length, int timeout = USB_DEFAULT_TIMEOUT)
        {
            lock (UsbLock)
            {
                binary = UsbServer_.Read(length, timeout);
            }

            if (binary != null)
            {
                return !(binary.Length.Equals(length));
            }

            return true;
        }

        /// <summary>
        /// The block is COMMAND_LENGTH zero bytes, with the command at index 1 and the sector at
        /// index 3. The cast keeps only the low 8 bits, so sector 300 would go out as 44.
        /// </summary>
        public static bool SendPcugCommand(byte command, int sector = 0, int timeout = USB_DEFAULT_TIMEOUT)
        {
            byte[] pcugCommand = new byte[FsmPCUGConst.COMMAND_LENGTH];

            pcugCommand[1] = command;
            pcugCommand[3] = (byte)sector;

            return SendBinary(pcugCommand, timeout);
        }

        /// <summary>
        /// Unlike most helpers, this returns null on failure rather than true; anything other than
        /// exactly length bytes in reply gives null.
        /// </summary>
        public static byte[] SendTextAndFixedBinary(string command, int length, int timeout)
        {
            byte[] response = new byte[length];
            lock (UsbLock)
            {
                UsbServer_.SendText(command, timeout);
                response = UsbServer_.Read(length, timeout);
            }

            if (response == null || !response.Length.Equals(length))
            {
                return null;
            }

            return response;

        }

        public static bool SendTextAndSendBinary(string command, byte[] binary, int timeout)
        {
            int sendResult;
            lock (UsbLock)
            {
                UsbServer_.SendText(command, timeout);
                sendResult = UsbServer_.SendBinary(ref binary, binary.Length, timeout);
            }
            if (!sendResult.Equals(0))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns true on failure. The text, its one-byte answer and the payload all go out under
        /// a single hold of the lock, so no other locked exchange can come between the command and
        /// its data.
        /// </summary>
        public static bool SendTextAndBinaryAndReceiveResponse(string command, byte[] binary, int timeout = USB_DEFAULT_TIMEOUT)
        {
            lock (UsbLock)
            {
                UsbServer_.SendText(command, timeout);
                byte[] response = UsbServer_.ReceiveBinary(timeout);

                // The device has to answer the command with exactly one byte before the payload is
                // sent; no answer at all comes back as null.
                if (response == null || response.Length != 1)
                {
                    return true;
                }

                // A reply byte of 21 is taken as a refusal, and the payload is not sent.
                if (response[0] == 21)
                {
                    return true;
                }

                int sendResult = UsbServer_.SendBinary(ref binary, binary.Length, timeout);
                if (!sendResult.Equals(0))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns true when the reply text is anything other than the driver's ACK string.
        /// </summary>
        public static bool SendTextAndReceiveResponse(string text, int timeout = USB_DEFAULT_TIMEOUT)
        {
            string responseText;
            lock (UsbLock)
            {
                UsbServer_.SendText(text, timeout);
                responseText = UsbServer_.ReceiveText(timeout);
            }

            if (!responseText.Equals(UsbServer_.ACK))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns null when the send fails or the reply equals the NAK string. The timeout
        /// argument applies only to the receive, and returning inside the lock releases it.
        /// </summary>
        public static string SendTextAndReceiveText(string text, int timeout)
        {
            string responseText;
            lock (UsbLock)
            {
                if (UsbServer_.SendText(text, USB_DEFAULT_TIMEOUT) != 0)
                {
                    return null;
                }

                responseText = UsbServer_.ReceiveText(timeout);
            }

            if (responseText.Equals(ResponseCodes.NAK))
            {
                return null;
            }
            return responseText;
        }

        /// <summary>
        /// Returns null on a failed send or on a missing or empty reply.
        /// </summary>
        public static byte[] SendTextAndReceiveFlexibleBinary(string text, int timeout)
        {
            byte[] value;
            lock (UsbLock)
            {
                if (UsbServer_.SendText(text, USB_DEFAULT_TIMEOUT) != 0)
                {
                    return null;
                }

                value = UsbServer_.ReceiveBinary(timeout);
            }
            if (value == null || value.Length == 0)
            {
                return null;
            }

            return value;
        }

        /// <summary>
        /// The driver sends and receives in one call; an empty reply, or one whose first byte is
        /// 21, gives null.
        /// </summary>
        public static byte[] SendCommandAndReceiveFlexibleBinary(string command, int timeout)
        {
            byte[] value;
            lock (UsbLock)
            {
                value = UsbServer_.CommandAndReceiveBinary(command, timeout);
            }

            if (value == null || value.Length == 0 || value[0] == 21)
            {
                return null;
            }

            return value;
        }

        public static bool SendCommandAndSendBinary(string command, byte[] binary, int timeout)
        {
            lock (UsbLock)
            {
                return UsbServer_.CommandAndSendBinary(command, ref binary, binary.Length, timeout);
            }
        }

        /// <summary>
        /// Reads the driver's strings on each access, so it needs Initialize to have run.
        /// </summary>
        public struct ResponseCodes
        {
            public static string ACK
            {
                get
                {
                    return UsbServer_.ACK;
                }
            }

            public static string NAK
            {
                get
                {
                    return UsbServer_.NAK;
                }
            }
        }

        /// <summary>
        /// A Windows Forms timer, so its ticks run on the thread that runs the window's message
        /// loop; Initialize sets its interval and handler.
        /// </summary>
        private static System.Windows.Forms.Timer usbAttachTimer_ = new System.Windows.Forms.Timer();
    }
}
