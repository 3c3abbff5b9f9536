/*
 * Turns a Motorola S-record firmware file into a full in-memory ROM image and programs it into a
 * device in upgrade (PCUG) mode, one flash sector at a time, through the static FsmUSBComm
 * helpers. A load allocates write and read images pre-filled with 0xFF, checks each record and
 * parses it into the write image, then takes the model name, version and two checksums from that
 * image. DoUpgrade walks the program sectors, copying each slice into sectorBuffer_ and running
 * erase, write, read-back and compare, with currentSector_ shared by those steps. Methods
 * returning bool report failure as true and leave the reason in errorMessage; status and progress
 * go out through delegates that must be assigned first.
 */
using System;
using System.IO;
using System.Collections;
using System.Globalization;

namespace DATACONNECTION
{
    partial class Pcug
    {
        /// <summary>
        /// Timeout in ms for the slow flash steps: the erase reply, the sector data send and its
        /// reply, the sector read-back and the internal-verify reply.
        /// </summary>
        private const int DataTransferTimeout = 5000;

        ///<summary>
        /// Pcug.cs 内で保持しているROMの情報
        ///</summary>
        public struct StROMInformation
        {
            public string modelName;
            public string version;
            /// <summary>
            /// Both checksums are stored as eight uppercase hex digits, as produced by
            /// CalculateChecksum8bit and CalculateChecksum32bit.
            /// </summary>
            public string checksum8bit;
            public string checksum32bit;

            public void Clear()
            {
                this.modelName = "";
                this.version = "";
                this.checksum8bit = "";
                this.checksum32bit = "";
            }

        }

        /// <summary>
        /// Filled by FsmPCUGConst.GetSectorInformation. Start and end are inclusive image
        /// addresses, and the copy loops index a sectorSize buffer with address minus start, so
        /// sectorSize has to cover end - start + 1 bytes.
        /// </summary>
        public struct StSectorInformation
        {
            public int sectorNumber;
            public uint startAddress;
            public uint endAddress;
            public uint sectorSize;
        }

        /// <summary>
        /// Invoked without null checks during loading and upgrading.
        /// </summary>
        public DelChangeStatus ChangeStatus;
        public DelStartProgress StartProgress;
        public DelReportProgress ReportProgress;
        public DelEndProgress EndProgress;
        #region variables
        /// <summary>
        /// Image of what should end up in flash, indexed by offset from ADDRESS_OFFSET, with 0xFF
        /// wherever no record wrote.
        /// </summary>
        private byte[] WriteROMData;
        /// <summary>
        /// Image of what the device returned, filled sector by sector by ReadSector.
        /// </summary>
        private byte[] ReadROMData;
        public StROMInformation newMotFirmware;
        public StROMInformation currentFirmware;
        private string errorMessage_;
        private StSectorInformation currentSector_;
        
        /// <summary>
        /// Holds the sector being written; ReadSector then replaces it with the bytes read back.
        /// </summary>
        private byte[] sectorBuffer_;
        #endregion
        #region property
        /// <summary>
        /// Every parse failure drops the buffers, so after a failed load this is false.
        /// </summary>
        public bool isDataReady
        {
            get
            {
                if (WriteROMData == null)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
        }
        public string errorMessage
        {
            get
            {
                return errorMessage_;
            }
        }
        /// <summary>
        /// Always empty, so the error texts that append it end right after the colon.
        /// </summary>
        private string errorInformation
        {
            get
            {
                return "";
            }
        }

        private StSectorInformation currentSector
        {
            get
            {
                return currentSector_;
            }
        }
        private byte[] sectorBuffer
        {
            get
            {
                return sectorBuffer_;
            }
        }

        public string newFirmwareVersion
        {
            get
            {
                return newMotFirmware.version;
            }
        }

        #endregion

        /// <summary>
        /// Returns true on failure, and each call starts from a fresh blank image. Opening the path
        /// goes through FileStream, so a missing file throws instead of returning true.
        /// </summary>
        public bool LoadMotFile(string fileName)
        {
            ChangeStatus("Loading File ...", null);
            // EnableROMBuffer(true) must run before parsing so that WriteROMData has a buffer
            // to fill.
            EnableROMBuffer(true);

            ArrayList ROMDataLines = new ArrayList();
            using (StreamReader reader = new StreamReader(new FileStream(fileName, FileMode.Open)))
            {
                string lineString;
                while ((lineString = reader.ReadLine()) != null)
                {
                    ROMDataLines.Add(lineString);
                }
            }
            return CreateWriteRomData(ROMDataLines);
        }

        /// <summary>
        /// Splits raw bytes into lines itself: CR bytes are dropped, LF ends a line, and every
        /// other byte becomes one char. With isNewData false the existing images are kept, so these
        /// records are laid over the ones loaded before.
        /// </summary>
        public bool LoadMotFile(byte[] romBuffer, bool isNewData)
        {

            ChangeStatus(FsmText.STATUS_LOADING_FILE, null);
            if (isNewData)
            {
                EnableROMBuffer(true);
            }

            ArrayList ROMDataLines = new ArrayList();
            string lineString = "";

            foreach (byte b in romBuffer)
            {
                if (b == 13)
                {
                    continue;
                }

                if (b == 10)
                {
                    ROMDataLines.Add(lineString);
                    lineString = "";
                    continue;
                }

                lineString += ((char)b).ToString();
            }

            // A final line with no LF after it still counts.
            if (lineString != "")
            {
                ROMDataLines.Add(lineString);
            }

            return CreateWriteRomData(ROMDataLines);
        }

        /// <summary>
        /// True means failure, and on failure the buffer is released. Every line but a blank one
        /// has to be a valid S-record with a correct checksum.
        /// </summary>
        private bool CreateWriteRomData(ArrayList ROMDataLines)
        {
            foreach (string lineString in ROMDataLines)
            {
                // A blank line holds no record and is passed over.
                if (lineString.Length == 0)
                {
                    continue;
                }

                // Any non-blank line that does not start with 'S' fails the whole load.
                if (lineString[0] != 'S')
                {
                    errorMessage_ = "This file is not Motorola S Type.";
                    EnableROMBuffer(false);

                    return true;
                }

                int lineLength;
                uint address;
                string writeData;
                byte checksum;

                try
                {
                    // Chars 2-3 hold the byte count, which covers address, data and checksum
                    // bytes; the last two chars hold the checksum, which becomes the starting
                    // value of the sum.
                    lineLength = int.Parse(lineString.Substring(2, 2), NumberStyles.HexNumber);
                    checksum = byte.Parse(lineString.Substring(lineString.Length - 2, 2), NumberStyles.HexNumber);
                    writeData = null;

                    switch (lineString[1])
                    {
                        // S0 is a header record: continue here skips the rest of the loop body and
                        // moves to the next line, so its checksum is never tested and nothing is
                        // stored.
                        case '0':
                            address = uint.Parse(lineString.Substring(4, 4), NumberStyles.HexNumber);
                            writeData = lineString.Substring(8, lineString.Length - 10);
                            continue;

                        // S1, S2 and S3 carry 2-, 3- and 4-byte addresses, so their data starts at
                        // char 8, 10 or 12 and stops before the two checksum chars.
                        case '1':
                            address = uint.Parse(lineString.Substring(4, 4), NumberStyles.HexNumber);
                            writeData = lineString.Substring(8, lineString.Length - 10);
                            break;

                        case '2':

                            address = uint.Parse(lineString.Substring(4, 6), NumberStyles.HexNumber);
                            writeData = lineString.Substring(10, lineString.Length - 12);
                            break;

                        case '3':

                            address = uint.Parse(lineString.Substring(4, 8), NumberStyles.HexNumber);
                            writeData = lineString.Substring(12, lineString.Length - 14);
                            break;

                        // S4 to S6 are skipped in the same way as S0.
                        case '4':
                        case '5':
                        case '6':
                            continue;

                        // S7, S8 and S9 end the file with a 4-, 3- or 2-byte address; writeData
                        // stays null for them, so only their checksum is tested.
                        case '7':
                            address = uint.Parse(lineString.Substring(4, 8), NumberStyles.HexNumber);
                            break;

                        case '8':
                            address = uint.Parse(lineString.Substring(4, 6), NumberStyles.HexNumber);
                            break;

                        case '9':
                            address = uint.Parse(lineString.Substring(4, 4), NumberStyles.HexNumber);
                            break;

                        default:
                            throw new FormatException();
                    }

                    // Adds the count byte and every address and data byte to the checksum byte,
                    // wrapping at 256. For "S1030000FC" the loop adds 03, 00 and 00 to FC, giving
                    // FF, which passes the test below.
                    for (int byteIndex = 0; byteIndex < lineLength; byteIndex++)
                    {
                        checksum += byte.Parse(lineString.Substring(byteIndex * 2 + 2, 2), NumberStyles.HexNumber);
                    }
                }
                catch (Exception ex) when (ex is FormatException || ex is ArgumentOutOfRangeException)
                {
                    // A non-hex character or a record shorter than its count is not an S-record.
                    errorMessage_ = "This File is Not Motorola S Type.";
                    EnableROMBuffer(false);

                    return true;
                }

                // A correct record sums to 0xFF, because its checksum is the ones' complement of
                // the low byte of the other bytes' sum.
                if (!checksum.Equals(byte.MaxValue))
                {
                    errorMessage_ = "ROM Data Checksum Error.";
                    EnableROMBuffer(false);

                    return true;
                }

                if (writeData != null)
                {
                    // An address below ADDRESS_OFFSET wraps to a large uint and fails the range
                    // test, so its data is dropped without an error.
                    uint offset = address - FsmPCUGConst.ADDRESS_OFFSET;
                    if (offset <= FsmPCUGConst.ADDRESS_ROM_END)
                    {
                        for (int dataIndex = 0; dataIndex < writeData.Length / 2; dataIndex++)
                        {
                            WriteROMData[(uint)(dataIndex + (int)offset)] = byte.Parse(writeData.Substring(dataIndex * 2, 2), NumberStyles.HexNumber);
                        }
                    }
                }
            }

            // Model name and version come from fixed places in the finished image, so they reflect
            // whichever record covered those addresses last.
            newMotFirmware.modelName = ByteToModelName(WriteROMData, FsmPCUGConst.ADDRESS_OF_MODEL);
            newMotFirmware.version = ByteToVersion(WriteROMData, FsmPCUGConst.ADDRESS_OF_VERSION);

            newMotFirmware.checksum8bit = CalculateChecksum8bit(WriteROMData);
            newMotFirmware.checksum32bit = CalculateChecksum32bit(WriteROMData);

            ChangeStatus("", null);
            errorMessage_ = null;

            return false;
        }

        /// <summary>
        /// Same probe as the one FsmUSBComm runs on attach: success, returned as false, needs an
        /// 8-byte reply with byte 6 zero. Unlike that probe, this one records a message and does
        /// not read the version.
        /// </summary>
        public bool CheckUpgradeMode()
        {
            if (FsmUSBComm.SendPcugCommand(FsmPCUGConst.COMMAND_UPGRADE_MODE))
            {
                errorMessage_ = "Upgrade Mode Error ( send ).";
                return true;
            }

            byte[] pcugAckData;
            if (FsmUSBComm.ReceiveFixedBinary(out pcugAckData,8))
            {
                errorMessage_ = "Upgrade Mode Error ( receive ).";
                return true;
            }

            if (!pcugAckData[6].Equals((byte)0))
            {
                errorMessage_ = "State Error.";
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns true on failure. The model name is stored before the version is requested, so a
        /// failed second request leaves the new name alongside the old version.
        /// </summary>
        public bool GetModelAndVersion()
        {
            if (!FsmUSBComm.isAttached)
            {
                return true;
            }

            byte[] modelData = GetInformation(FsmPCUGConst.COMMAND_FOR_MODELNAME);
            if (modelData == null)
            {
                return true;
            }

            currentFirmware.modelName = ByteToModelName(modelData);

            byte[] versionData = GetInformation(FsmPCUGConst.COMMAND_FOR_VERSION);
            if (versionData == null)
            {
                return true;
            }

            currentFirmware.version = ByteToVersion(versionData);

            return false;
        }

        /// <summary>
        /// Returns null on failure; on success it returns exactly INFORMATION_LENGTH raw bytes,
        /// which ByteToModelName or ByteToVersion then trim.
        /// </summary>
        public byte[] GetInformation(byte command)
        {
            byte[] information;

            if (FsmUSBComm.SendPcugCommand(command))
            {
                errorMessage_ = "Information Error ( Send ).";
                return null;
            }

            if (FsmUSBComm.ReceiveFixedBinary(out information,FsmPCUGConst.INFORMATION_LENGTH))
            {
                errorMessage_ = "Information Error ( Receive ).";
                return null;
            }

            return information;
        }

        /// <summary>
        /// Returns true at the first failing step; later sectors are not touched, and EndProgress
        /// is only called after every sector succeeds.
        /// </summary>
        public bool DoUpgrade()
        {
            if (!FsmUSBComm.isAttached)
            {
                errorMessage_ = "USB Connection Not Ready.";
                return true;
            }

            if (!isDataReady)
            {
                errorMessage_ = "ROM Data Not Ready.";
                return true;
            }

            // Progress runs from the first to the last program sector number and is reported once
            // per sector, before that sector is handled.
            StartProgress( FsmPCUGConst.SECTOR_PROGRAM_START, FsmPCUGConst.SECTOR_PROGRAM_END, null);

            for (int i = FsmPCUGConst.SECTOR_PROGRAM_START; i <= FsmPCUGConst.SECTOR_PROGRAM_END; i++)
            {
                ReportProgress( i );
                if (FsmPCUGConst.GetSectorInformation(i, out currentSector_))
                {
                    errorMessage_ = "Sector Info Error.";
                    return true;
                }

                sectorBuffer_ = new byte[currentSector.sectorSize];
                bool sectorBufferAllFF = true;

                // Copies the sector's slice of the write image and notes whether any byte differs
                // from 0xFF, the fill used for addresses that no record wrote.
                for (uint address = currentSector.startAddress; address <= currentSector.endAddress; address++)
                {
                    if ((sectorBuffer[address - currentSector.startAddress] = WriteROMData[address]) != byte.MaxValue)
                    {
                        sectorBufferAllFF = false;
                    }
                }
                

                // Only a sector inside the message range that is entirely 0xFF is left untouched.
                // Every other sector is erased and read back, and the write and compare steps are
                // skipped when it is all 0xFF.
                if (!((FsmPCUGConst.SECTOR_MESSAGE_START <= i) && (i <= FsmPCUGConst.SECTOR_MESSAGE_END) && sectorBufferAllFF))
                {
                    ChangeStatus("Flash Erase",null);
                    if (EraseSector())
                    {
                        return true;
                    }

                    if (!sectorBufferAllFF)
                    {
                        ChangeStatus("Flash Write", null);
                        if (WriteSector())
                        {
                            return true;
                        }
                    }

                    ChangeStatus("Flash Read", null);
                    if (ReadSector())
                    {
                        return true;
                    }

                    if (!sectorBufferAllFF)
                    {
                        ChangeStatus("Flash Verify", null);
                        if (VerifySector())
                        {
                            return true;
                        }
                    }
                }

            }

            ChangeStatus("", null);

            EndProgress();

            return false;
        }

        /// <summary>
        /// The device answers each PCUG command with an 8-byte block, and byte 6 being zero means
        /// the step succeeded.
        /// </summary>
        private bool EraseSector()
        {
            if (FsmUSBComm.SendPcugCommand(FsmPCUGConst.COMMAND_ERASE,currentSector.sectorNumber))
            {
                errorMessage_ = string.Format("Erase Error ( Send ): " + errorInformation);
                return true;
            }

            byte[] responseByte;
            if (FsmUSBComm.ReceiveFixedBinary(out responseByte,8, DataTransferTimeout))
            {
                errorMessage_ = string.Format("Erase Error ( Receive ): " + errorInformation);
                return true;
            }

            if (!responseByte[6].Equals((byte)0))
            {
                errorMessage_ = string.Format("Flash Erase Error.");
                return true;
            }
            return false;
        }

        /// <summary>
        /// Uses two handshakes: the command is acknowledged first, then the whole sector buffer is
        /// sent and acknowledged again, with the data send and the second reply using the longer
        /// timeout.
        /// </summary>
        private bool WriteSector()
        {
            if (FsmUSBComm.SendPcugCommand(FsmPCUGConst.COMMAND_WRITE, currentSector.sectorNumber))
            {
                errorMessage_ = string.Format("Write Error ( Send ): " + errorInformation);
                return true;
            }

            byte[] responseByteData;
            if (FsmUSBComm.ReceiveFixedBinary(out responseByteData,8))
            {
                errorMessage_ = string.Format("Write Error ( Receive ): " + errorInformation);
                return true;
            }

            if (!responseByteData[6].Equals((byte)0))
            {
                errorMessage_ = string.Format("Flash Write Error.");
                return true;
            }

            if (FsmUSBComm.SendBinary(sectorBuffer, DataTransferTimeout))
            {
                errorMessage_ = string.Format("Write Error ( Send ): " + errorInformation);
                return true;
            }

            if (FsmUSBComm.ReceiveFixedBinary(out responseByteData,8, DataTransferTimeout))
            {
                errorMessage_ = string.Format("Write Error ( Receive ): " + errorInformation);
                return true;
            }

            if (!responseByteData[6].Equals((byte)0))
            {
                errorMessage_ = string.Format("Flash Write Error.");
                return true;
            }
            return false;
        }

        private bool ReadSector()
        {
            if (FsmUSBComm.SendPcugCommand(FsmPCUGConst.COMMAND_READ, currentSector.sectorNumber))
            {
                errorMessage_ = string.Format("Read Error ( Send ): " + errorInformation);
                return true;
            }
            
            // ReceiveFixedBinary writes straight into sectorBuffer_, so from here on the buffer
            // holds the flash contents; a short or missing read fails the step.
            if (FsmUSBComm.ReceiveFixedBinary( out sectorBuffer_, (int)currentSector.sectorSize, DataTransferTimeout))
            {
                errorMessage_ = string.Format("Read Error ( Receive ): " + errorInformation);
                return true;
            }

            for (uint i = currentSector.startAddress; i <= currentSector.endAddress; i++)
            {
                ReadROMData[i] = sectorBuffer[i - currentSector.startAddress];
            }

            return false;
        }

        /// <summary>
        /// Compares the two images over this sector first, then asks the device to run its own
        /// check of the sector.
        /// </summary>
        private bool VerifySector()
        {
            for (uint i = currentSector.startAddress; i <= currentSector.endAddress; i++)
            {
                if (WriteROMData[i] != ReadROMData[i])
                {
                    errorMessage_ = string.Format("Verify Error : Sector " + currentSector.sectorNumber.ToString("00"));
                    return true;
                }
            }

            if (FsmUSBComm.SendPcugCommand(FsmPCUGConst.COMMAND_VERIFY_INTERNAL, currentSector.sectorNumber))
            {
                errorMessage_ = string.Format("Internal Verify Error ( Send ): " + errorInformation);
                return true;
            }

            byte[] responseByteData;

            if (FsmUSBComm.ReceiveFixedBinary(out responseByteData,8, DataTransferTimeout))
            {
                errorMessage_ = string.Format("Internal Verify Error ( Receive ): " + errorInformation);
                return true;
            }

            if (!responseByteData[6].Equals((byte)0))
            {
                errorMessage_ = string.Format("Internal Verify Error : Sector " + currentSector.sectorNumber.ToString("00"));
                return true;
            }

            return false;
        }

        /// <summary>
        /// Records the read image's checksums into currentFirmware before comparing the whole ROM
        /// range byte by byte.
        /// </summary>
        private bool VerifyAllSector()
        {
            currentFirmware.checksum8bit = CalculateChecksum8bit(ReadROMData);
            currentFirmware.checksum32bit = CalculateChecksum32bit(ReadROMData);

            for (uint i = 0; i <= FsmPCUGConst.ADDRESS_ROM_END; i++)
            {
                if (WriteROMData[i] != ReadROMData[i])
                {
                    errorMessage_ = string.Format("Verify Error.");
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Only the send is checked; no reply is read.
        /// </summary>
        public bool RequestRestart()
        {
            if (FsmUSBComm.SendPcugCommand(FsmPCUGConst.COMMAND_RESTART))
            {
                errorMessage_ = string.Format("Restart Error : " + errorInformation);
                return true;
            }
            return false;
        }

        #region functions
        /// <summary>
        /// A plain sum of every byte from 0 to ADDRESS_ROM_END, kept in a uint and shown as eight
        /// hex digits; bytes 01, 02 and FF give "00000102".
        /// </summary>
        private string CalculateChecksum8bit(byte[] ROMData)
        {
            uint checksum = 0;
            for (uint i = 0; i <= FsmPCUGConst.ADDRESS_ROM_END; i++)
            {
                checksum += ROMData[i];
            }
            return checksum.ToString("X8");
        }

        /// <summary>
        /// Reads the image as big-endian 32-bit words at every fourth address up to 0x3FFFFC and
        /// adds them with wrap-around, so bytes 01 02 03 04 count as 0x01020304. This fixed bound
        /// covers a 4 MB image whatever ADDRESS_ROM_END is.
        /// </summary>
        private string CalculateChecksum32bit(byte[] ROMdata)
        {
            uint checksum = 0;
            for (uint i = 0; i <= 0x003FFFFC; i += 4)
            {
                checksum += (uint)ROMdata[i] << 24;
                checksum += (uint)ROMdata[i + 1] << 16;
                checksum += (uint)ROMdata[i + 2] << 8;
                checksum += ROMdata[i + 3];
            }

            return checksum.ToString("X8");
        }

        /// <summary>
        /// Drops every NUL byte wherever it appears, while ByteToVersion stops at the first one:
        /// for bytes A, B, 0, C the name is "ABC" and the version is "AB".
        /// </summary>
        private string ByteToModelName(byte[] byteArray, uint position = 0)
        {
            string nameString = "";

            for (int i = 0; i < FsmPCUGConst.INFORMATION_LENGTH; i++)
            {
                char nameChar = (char)byteArray[i + position];
                if (nameChar.Equals('\0'))
                {
                    continue;
                }
                nameString += nameChar.ToString();
            }
            return nameString;
        }

        public string ByteToVersion(byte[] byteArray, uint position = 0)
        {
            string versionString = "";

            bool isVersionEndFound = false;

            for (int i = 0; i < FsmPCUGConst.INFORMATION_LENGTH; i++)
            {
                char nameChar = (char)byteArray[i + position];
                if (nameChar.Equals('\0'))
                {
                    isVersionEndFound = true;
                }

                if (!isVersionEndFound)
                {
                    versionString += nameChar.ToString();
                }
            }
            return versionString;
        }

        #endregion

        /// <summary>
        /// true makes blank (0xFF) 4 MB write and read images; false drops them.
        /// </summary>
        private void EnableROMBuffer(bool enable)
        {
            WriteROMData = null;
            ReadROMData = null;
            if (!enable)
            {
                return;
            }
            WriteROMData = new byte[FsmPCUGConst.ADDRESS_ROM_SIZE];
            ReadROMData = new byte[FsmPCUGConst.ADDRESS_ROM_SIZE];
            // The 0xFF fill makes unloaded addresses look blank, and DoUpgrade relies on that to
            // skip writing empty sectors.
            for (int i = 0; i < WriteROMData.Length; i++)
            {
                WriteROMData[i] = byte.MaxValue;
                ReadROMData[i] = byte.MaxValue;
            }
        }
    }
}
