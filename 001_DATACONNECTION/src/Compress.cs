/*
 * File helpers, a reversible byte shuffle and GZip wrappers that work on byte arrays. ShuffleEX,
 * GZipCompress and GZipDecompress report their outcome by return value: false means success, and
 * true means an exception was caught and the ref buffer should not be used. ShuffleEX with
 * pShuffle true is undone by a second call with pShuffle false and the same pPattern.
 */
using System;
using System.IO;

namespace DATACONNECTION
{
    /// <summary>
    /// None of the methods below throw it; they return flags instead.
    /// </summary>
    class CompressException : ApplicationException
    {
        public CompressException(string msg = "")  : base("CompressException : " + msg){}
    }
    
    static class Compress
    {
        public static byte[] ReadFileStream(string fileName)
        {
            byte[] result;
            using (FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read))
            {
                // The buffer is sized to the file length at the moment the file is opened.
                result = new byte[fs.Length];
                fs.Read(result, 0, result.Length);
            }
            return result;
        }
        public static void WriteFileStream(string fileName, byte[] byteArray)
        {
            // FileMode.Create truncates an existing file, so afterwards the file holds exactly
            // byteArray.
            using (FileStream fs = new FileStream(fileName, FileMode.Create, FileAccess.Write))
            {
                fs.Write(byteArray, 0, byteArray.Length);
            }
        }
        //シャフリング　pIbufferのシャフリングをpOBufferに出力  
        //pShffleでは1にするとシャフリング、0に設定すると逆シャフリング動作 
        //pPattern シャフリング数 
        public static bool ShuffleEX(byte[] pIBuffer, ref byte[] pOBuffer, bool pShuffle, int pPattern)
        {
            try
            {
                int pBufferSize = pIBuffer.Length;
                pOBuffer = new byte[pBufferSize];

                // The input is seen as mod leading bytes plus count rows of pPattern bytes.
                // Example: with 7 bytes and pPattern 3, count is 2 and mod is 1, and shuffling
                // gives in6, in4, in2, in0, in5, in3, in1. A pPattern of zero throws
                // DivideByZeroException here, and the method returns true.
                int count = pBufferSize / pPattern; //　１行分の文字数  		
                int mod = pBufferSize % pPattern; //　最後のぶり数  

                if (pShuffle == true)
                {

                    //　mod分シャフリングせずにpOBufferに出力（効果を出すためシャフリングしない。）  
                    if (mod != 0)
                    {
                        // The last mod input bytes go, reversed, to the front slots, which the
                        // main loop leaves free because every sPtr is shifted by mod.
                        for (int v = 0; v < mod; v++)
                        {
                            pOBuffer[v] = pIBuffer[pBufferSize - v - 1];
                        }
                    }
                    for (int j = 0; j < pPattern; j++)
                    {
                        for (int i = 0; i < count; i++)
                        {
                            // Each block of count input bytes, j, fills column pPattern-j-1 of
                            // every row. An input shorter than pPattern gives a count of 0, so
                            // only the mod loop runs.
                            int sPtr = i * pPattern + (pPattern - j - 1) + mod;  //　mod分ずらす  
                            int dPtr = j * count + i;
                            pOBuffer[sPtr] = pIBuffer[dPtr];
                        }
                    }
                }
                else if (pShuffle == false)
                {

                    // mod分アンシャフリングせずにpOBufferに出力（効果を出すためシャフリングしない。）  
                    if (mod != 0)
                    {
                        for (int i = 0; i < mod; i++)
                        {
                            // This mirrors the shuffle: the first mod bytes go back, reversed, to
                            // the end, and each column is read back into its block.
                            pOBuffer[pBufferSize - i - 1] = pIBuffer[i];
                        }
                    }
                    for (int j = 0; j < pPattern; j++)
                    {
                        for (int i = 0; i < count; i++)
                        {
                            int sPtr = i * pPattern + (pPattern - j - 1) + mod;  //　mod分ずらす  
                            int dPtr = j * count + i;
                            pOBuffer[dPtr] = pIBuffer[sPtr];
                        }
                    }
                }
                // False means success here, the opposite of the usual bool convention.
                return false; // 正常終了 
            }

            catch
            {
                return true; // pOBufferのメモリ領域が確保できませんでした。  
            }
        }


        //使用libのCompression機能を使用　GZip使用     
        public static bool GZipCompress(byte[] byteArray, ref byte[] compressBuffer)
        {
            try
            {
                // leaveOpen true keeps this stream usable after the GZipStream is disposed.
                MemoryStream msStoreOut = new MemoryStream();   // ストア用
                using (
                    System.IO.Compression.GZipStream gZipStream = new System.IO.Compression.GZipStream(msStoreOut,
                      System.IO.Compression.CompressionMode.Compress,
                                   true))
                {
                    gZipStream.Write(byteArray, 0, byteArray.Length);
                }
                // This must come after the using block. Disposing the GZipStream writes the final
                // block and footer, so ToArray called earlier would give truncated data.
                compressBuffer = msStoreOut.ToArray();
                return false;
            }
            catch
            {
                // pOBufferのメモリ領域が確保できませんでした。  
                return true;
            }
        }

        //使用libのCompressionを使用  
        public static bool GZipDecompress(byte[] byteArray, ref byte[] decompressBuffer)
        {
            try
            {
                // The caller must allocate decompressBuffer, and its length is the maximum output
                // size; decompressed data beyond it is dropped. A null buffer or corrupt input
                // throws inside the try, and the method returns true.
                byte[] outputBuffer = new byte[decompressBuffer.Length];
                MemoryStream compressedStream = new MemoryStream(byteArray);
                System.IO.Compression.GZipStream gzipStream = new System.IO.Compression.GZipStream(compressedStream, System.IO.Compression.CompressionMode.Decompress);
                // Read may return less than there is, so it is called until the stream ends.
                int count = 0, read;
                while (count < outputBuffer.Length && (read = gzipStream.Read(outputBuffer, count, outputBuffer.Length - count)) > 0)
                {
                    count += read;
                }
                gzipStream.Close();
                // The buffer is replaced by one holding exactly the bytes read, so the caller sees
                // the real length.
                decompressBuffer = new byte[count];
                Array.Copy(outputBuffer, 0, decompressBuffer, 0, count);
                return false;
            }
            catch
            {
                return true;
            }
        }
    }
}
