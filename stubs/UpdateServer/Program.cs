// Stand-in for the update server that TabFormUpgrade and VersionManager ask for news: a small
// HTTP server on 127.0.0.1 (System.Net.HttpListener). It serves the update information (XML in
// namespace "elnozo", an Update element for the firmware, model 12SR, and one for the program,
// model DC12) and the firmware file the information names: a .selnodor made from a small
// S-record image with model and version at the addresses Pcug reads, gzip-compressed and then
// scattered the way ShuffleEX does with interval 3. What it lists comes from a data file read at
// every request, so a test can serve a newer program or firmware.
// Usage: mono UpdateServer.exe <port, 0 for any free one> [data file, default UpdateServer.txt
// beside it]; it prints "listening on http://127.0.0.1:<port>/" once it listens.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Xml;

namespace UpdateServer
{
    static class Program
    {
        static int Main(string[] args)
        {
            string dataFile = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateServer.txt");
            int port = int.Parse(args[0]);
            if (port == 0)
            {
                TcpListener free = new TcpListener(IPAddress.Loopback, 0);
                free.Start();
                port = ((IPEndPoint)free.LocalEndpoint).Port;
                free.Stop();
            }
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("listening on http://127.0.0.1:" + port + "/");
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                byte[] body = Answer(ReadData(dataFile), context.Request.Url.AbsolutePath);
                if (body == null)
                    context.Response.StatusCode = 404;
                else
                    context.Response.OutputStream.Write(body, 0, body.Length);
                context.Response.Close();
            }
        }

        static Dictionary<string, string> ReadData(string file)
        {
            Dictionary<string, string> data = new Dictionary<string, string>();
            foreach (string line in File.ReadAllLines(file))
            {
                int equal = line.IndexOf('=');
                if (!line.StartsWith("#") && equal > 0)
                    data[line.Substring(0, equal).Trim()] = line.Substring(equal + 1).Trim();
            }
            return data;
        }

        // The information or the firmware file for a path (the query string is not looked at).
        static byte[] Answer(Dictionary<string, string> data, string path)
        {
            if (path == data["firmware.directory"] + data["firmware.file"])
                return Firmware(data["firmware.model"], data["firmware.version"]);
            if (path != data["information"])
                return null;

            MemoryStream xml = new MemoryStream();
            using (XmlWriter writer = XmlWriter.Create(xml, new XmlWriterSettings { Indent = true }))
            {
                writer.WriteStartElement("UpdateInformation", "elnozo");
                WriteUpdate(writer, "12SR", data, "firmware", Firmware(data["firmware.model"], data["firmware.version"]).Length + " bytes");
                WriteUpdate(writer, "DC12", data, "program", data["program.size"]);
                writer.WriteEndElement();
            }
            return xml.ToArray();
        }

        static void WriteUpdate(XmlWriter writer, string model, Dictionary<string, string> data, string prefix, string size)
        {
            writer.WriteStartElement("Update", "elnozo");
            writer.WriteAttributeString("model", model);
            writer.WriteAttributeString("date", data[prefix + ".date"]);
            writer.WriteElementString("version", "elnozo", data[prefix + ".version"]);
            writer.WriteElementString("directory", "elnozo", data[prefix + ".directory"]);
            writer.WriteElementString("file-name", "elnozo", data[prefix + ".file"]);
            writer.WriteElementString("file-size", "elnozo", size);
            writer.WriteEndElement();
        }

        // S-records: a header, some code at the start of the 4 MiB window (0x07000000), model and
        // version (16 bytes each) at 0x073AFFD0 and 0x073AFFE0, and the end record.
        static byte[] Firmware(string model, string version)
        {
            StringBuilder image = new StringBuilder();
            image.Append(Record('0', 0, Encoding.ASCII.GetBytes("DC12 stand-in")));
            byte[] code = Encoding.ASCII.GetBytes(("firmware " + model + " " + version + " ").PadRight(64, '.'));
            for (int offset = 0; offset < code.Length; offset += 16)
                image.Append(Record('3', 0x07000000u + (uint)offset, Slice(code, offset, 16)));
            image.Append(Record('3', 0x073AFFD0u, Slice(Encoding.ASCII.GetBytes(model), 0, 16)));
            image.Append(Record('3', 0x073AFFE0u, Slice(Encoding.ASCII.GetBytes(version), 0, 16)));
            image.Append(Record('7', 0x07000000u, new byte[0]));

            MemoryStream compressed = new MemoryStream();
            using (GZipStream gzip = new GZipStream(compressed, CompressionMode.Compress))
            {
                byte[] text = Encoding.ASCII.GetBytes(image.ToString());
                gzip.Write(text, 0, text.Length);
            }
            return Scatter(compressed.ToArray(), 3);
        }

        static byte[] Slice(byte[] bytes, int offset, int length)
        {
            byte[] part = new byte[length];
            Array.Copy(bytes, offset, part, 0, Math.Min(length, bytes.Length - offset));
            return part;
        }

        // One record: type, count, address (2 bytes for S0, 4 for S3/S7), data and the one's
        // complement checksum of count, address and data.
        static string Record(char type, uint address, byte[] data)
        {
            int addressLength = type == '0' ? 2 : 4;
            List<byte> bytes = new List<byte> { (byte)(addressLength + data.Length + 1) };
            for (int i = addressLength - 1; i >= 0; i--)
                bytes.Add((byte)(address >> (8 * i)));
            bytes.AddRange(data);
            int sum = 0;
            StringBuilder line = new StringBuilder("S").Append(type);
            foreach (byte b in bytes)
            {
                line.Append(b.ToString("X2"));
                sum += b;
            }
            return line.Append(((byte)~sum).ToString("X2")).Append("\r\n").ToString();
        }

        // The scatter that the program's ShuffleEX gathers back: the last (length % interval)
        // bytes go reversed to the front, the rest in interval columns, each written backwards.
        static byte[] Scatter(byte[] input, int interval)
        {
            byte[] output = new byte[input.Length];
            int count = input.Length / interval, remainder = input.Length % interval;
            for (int i = 0; i < remainder; i++)
                output[i] = input[input.Length - i - 1];
            for (int j = 0; j < interval; j++)
                for (int k = 0; k < count; k++)
                    output[(k + 1) * interval - (j + 1) + remainder] = input[j * count + k];
            return output;
        }
    }
}
