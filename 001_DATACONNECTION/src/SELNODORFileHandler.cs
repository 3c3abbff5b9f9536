/*
 * Reads and writes whole files as byte arrays, reorders a buffer with a reversible interleave and
 * its inverse, and inflates GZip data into a new array. Calling ShuffleEX with isShuffle true and
 * then with isShuffle false, using the same interval, gives back the original bytes. ShuffleEX and
 * GZipDecompress return false on success; on failure they return true and leave their out array
 * null.
 */
using System;
using System.IO;
using System.IO.Ports;

namespace DATACONNECTION
{
	static class SELNODORFileHandler
	{
        /// <summary>
        /// Sizes the buffer to the file length and fills it with a single Read call. The using
        /// block closes the stream even if reading throws.
        /// </summary>
        public static byte[] ReadFileStream(string fileName)
        {
            byte[] buffer;
            // ＦｉｌｅＳｔｒｅａｍオブジェクトの作成
            using (FileStream fs = new System.IO.FileStream(
                fileName,
                FileMode.Open,
                FileAccess.Read))
            {
                // ファイルを読み込むバイト型配列を作成する
                buffer = new byte[fs.Length];
                // ファイルの内容をすべて読み込む
                fs.Read(buffer, 0, buffer.Length);
            }
            return buffer;
        }

        /// <summary>
        /// FileMode.Create makes the file or truncates an existing one, so byteStream replaces all
        /// of the old content.
        /// </summary>
        public static void WriteFileStream(string fileName, byte[] byteStream)
        {
            // ＦｉｌｅＳｔｒｅａｍオブジェクトの作成
            using (FileStream fs = new System.IO.FileStream(
                fileName,
                FileMode.Create,
                FileAccess.Write))
            {
                // ファイルの内容をすべて書き込む
                fs.Write(byteStream, 0, byteStream.Length);
            }
        }


        /// <summary>
        /// Moves the last remainder = length % interval bytes to the front, reversed, and lays the
        /// rest out in interval columns of quotient bytes. Example with length 7 and interval 3
        /// (quotient 2, remainder 1): shuffling gives [in6, in4, in2, in0, in5, in3, in1], and
        /// unshuffling maps each position back. An interval of zero throws DivideByZeroException,
        /// which is caught and reported as failure.
        /// </summary>
        public static bool ShuffleEX(byte[] inputBuffer, out byte[] outputBuffer, bool isShuffle, int interval)
        {
            //処理に失敗した時にTRUEを返す
            try
            {
                int remainder;
                int quotient;
                int index;
                int circleCount;
                int length;

                //入力値を取得
                length = inputBuffer.Length;
                // Every output index is written exactly once: the remainder loop fills 0 to
                // remainder-1, and the column loops fill remainder to length-1.
                outputBuffer = new byte[length];

                //商を取得
                quotient = length / interval;
                //余りを取得
                remainder = length % interval;

                //書込み処理の場合
                if (isShuffle)
                {
                    //余りの数だけループ
                    for (int i = 0; i < remainder; i++)
                    {
                        //出力値に入力値を代入
                        outputBuffer[i] = inputBuffer[length - (i + 1)];
                    }
                    //書き込みシャッフル回数だけループ
                    for (int j = 0; j < interval; j++)
                    {
                        //商の数だけループ
                        for (int k = 0; k < quotient; k++)
                        {
                            //配列添字の取得
                            index = ((k + 1) * interval) - (j + 1) + remainder;
                            //ループ数の取得
                            circleCount = (j * quotient) + k;
                            //出力値に入力値を代入
                            outputBuffer[index] = inputBuffer[circleCount];
                        }
                    }
                }
                    //読込み処理の場合
                else
                {
                    //余りの数だけループ
                    for (int i = 0; i < remainder; i++)
                    {
                        //出力値に入力値を代入
                        outputBuffer[length - (i + 1)] = inputBuffer[i];
                    }
                    //読込みシャッフル回数だけループ
                    for (int j = 0; j < interval; j++)
                    {
                        //商の数だけループ
                        for (int k = 0; k < quotient; k++)
                        {
                            //配列添字の取得
                            index = ((k + 1) * interval) - (j + 1) + remainder;
                            //ループ数の取得
                            circleCount = (j * quotient) + k;
                            //出力値に入力値を代入
                            outputBuffer[circleCount] = inputBuffer[index];
                        }
                    }
                }

                //処理成功時
                return false;
            }
            catch (Exception e)
            {
                //出力値を初期化
                outputBuffer = null;
                //処理失敗時
                return true;
            }
        }

        /// <summary>
        /// Reads the decompressed stream into one fixed buffer of 104857600 bytes until the stream
        /// ends or the buffer is full, then copies only the bytes read into decompressed. Anything
        /// past the buffer size is not read. Data that is not valid GZip throws inside the try and
        /// is reported as failure.
        /// </summary>
        public static bool GZipDecompress(byte[] compressed, out byte[] decompressed)
        {
            try
            {
                using (MemoryStream baseStream = new MemoryStream(compressed))
                {
                    byte[] buffer = new byte[104857600];
                    baseStream.Position = 0;
                    using (System.IO.Compression.GZipStream decompresser = new System.IO.Compression.GZipStream(baseStream, System.IO.Compression.CompressionMode.Decompress))
                    {
                        int decompresseLength = 0;
                        int readLength;
                        // A loop is needed because one Read may return fewer bytes than asked for;
                        // it ends when Read returns 0 at the end of the data.
                        while (decompresseLength < buffer.Length
                            && (readLength = decompresser.Read(buffer, decompresseLength, buffer.Length - decompresseLength)) > 0)
                        {
                            decompresseLength += readLength;
                        }
                        decompressed = new byte[decompresseLength];
                        Array.Copy(buffer, 0, decompressed, 0, decompresseLength);
                    }
                }
            }
            catch (Exception e)
            {
                //出力値を初期化
                decompressed = null;
                //処理失敗時
                return true;
            }
            return false;
        }
	}
}
