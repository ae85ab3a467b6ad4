/*
 * Puts request frames onto a SerialPort and reads back fixed-size replies, retrying on timeouts
 * and on malformed or mismatched replies. Each exchange clears stale input, writes the frame and
 * then blocks until the expected byte count arrives. The write and the read run under one lock, so
 * replies cannot be interleaved between threads. The response classes' Initialize methods parse
 * replies and check their CRC, and the Validate methods compare headers; both throw exception
 * types that the retry loops treat as recoverable. Connection and the slave-address reader make a
 * single attempt and do not retry.
 */
using QuickLibrary.Utility;
using QuickModbus.Message;
using System;
using System.IO;
using System.IO.Ports;
using System.Linq;
using Unme.Common;

namespace QuickModbus.IO
{
    public class ModbusSerialTransport : IDisposable
    {
        /// <summary>
        /// Every frame kind here has this four-byte header before any data or CRC, and the
        /// address-assignment message is exactly this long.
        /// </summary>
        private const int ResponseStartLength = 4;
        // 反回訊號變成 slave adress + function code + start address + data length + 16位元 CRC check
        private const int ResponseLengthNoData = 6;

        private SerialPort _serialPort;
        /// <summary>
        /// Guards the write-then-read pair so that one thread's reply is never consumed by another
        /// thread's read.
        /// </summary>
        private object _syncLock = new Object();

        #region Constructor

        /// <summary>
        /// CommTransport物件初始化。
        /// </summary>
        /// <param name="serialPort"></param>
        public ModbusSerialTransport(SerialPort serialPort)
        {
            _serialPort = serialPort;
        }
        #endregion

        /// <summary>
        /// 和站台(電焊台)作連線
        /// </summary>
        /// <param name="message"></param>
        public void Connection(IModbusMessage message)
        {
            // Seven bytes is the reply to a one-byte read: four header bytes, one data byte and
            // two CRC bytes.
            byte[] readBuffer = new byte[7];
            int offset;

            lock (_syncLock)
            {
                Write(message);

                offset = 0;

                // Loops because SerialPort.Read may return fewer bytes than asked for. A silent
                // device ends in TimeoutException only if ReadTimeout is set.
                while (offset != readBuffer.Length)
                {
                    offset += _serialPort.Read(readBuffer, offset, readBuffer.Length - offset);
                }

                // Only the CRC is checked; the header and the data byte are not compared with the
                // request.
                if (!CheckCrc(readBuffer))
                {
                    throw new IOException("CRC Check Failed。");
                }                
            }
            
        }

        /// <summary>
        /// 電焊台序列號
        /// </summary>
        /// <param name="request"></param>
        /// <param name="retries"></param>
        /// <returns></returns>
        public Response_SerialNumber SerialNumber_Communication(RequestRead_SerialNumber request, int retries)
        {
            Response_SerialNumber response = null;
            byte[] responseBytes;
            int attempt = 1;
            bool success = false;

            // With retries 1, the first recoverable failure is swallowed and the second is
            // rethrown, so at most two exchanges happen.
            do
            {
                try
                {
                    lock (_syncLock)
                    {
                        SerialNumber_Write(request);
                        // 24 + 6 = 30 bytes, the exact length that
                        // Response_SerialNumber.Initialize accepts.
                        responseBytes = Read(request.DataLength + ResponseLengthNoData);
                    }

                    response = new Response_SerialNumber();
                    response.Initialize(responseBytes);
                    // Validation runs outside the lock, so another thread may start its exchange
                    // while this reply is being checked.
                    ValidateResponse_SerialNumber(request, response);
                    success = true;
                }
                catch (Exception exception)
                {
                    // Handle expected exceptions here.
                    if (exception is TimeoutException || exception is IOException
                        || exception is ArgumentNullException || exception is FormatException)
                    {
                        //如嘗試(retries=1，表示只能試1次，使用在false下超過1次，第2次不必再進迴圈，引發Exception)
                        if (attempt++ > retries)
                        {
                            throw;
                        }
                    }
                    // Rethrow exception if caller is not expecting a failure response.
                    else
                    {
                        throw;
                    }
                }
            } while (success == false);

            return response;
        }

        /// <summary>
        /// 站台通訊
        /// </summary>
        /// <param name="request"></param>
        /// <param name="retries"></param>
        /// <returns></returns>
        public Response Communication(IModbusMessage request, int retries)
        {
            Response response = null;
            byte[] responseBytes;
            int attempt = 1;
            bool success = false;

            do
            {
                try
                {
                    lock (_syncLock)
                    {
                        Write(request);
                        // The read length comes from the request. A reply whose length byte
                        // differs therefore fails in Initialize with FormatException and never
                        // reaches the length check in ValidateResponse.
                        responseBytes = Read(request.DataLength + ResponseLengthNoData);
                    }

                    response = new Response();
                    response.Initialize(responseBytes);
                    // A header mismatch throws IOException, which the loop retries just like a
                    // timeout.
                    ValidateResponse(request, response);
                    success = true;
                }
                catch (Exception exception)
                {
                    // Handle expected exceptions here.
                    if (exception is TimeoutException || exception is IOException
                        || exception is ArgumentNullException || exception is FormatException)
                    {
                        //如嘗試(retries=1，表示只能試1次，使用在false下超過1次，第2次不必再進迴圈，引發Exception)
                        if (attempt++ > retries)
                        {
                            // Trace for retries 2: failures at attempts 1 and 2 loop again, and
                            // the third failure sees 3 > 2 and rethrows.
                            throw;
                        }
                    }
                    // Rethrow exception if caller is not expecting a failure response.
                    else
                    {
                        // Any other exception, such as InvalidOperationException from a closed
                        // port, leaves at once without a retry.
                        throw;
                    }
                }
            } while (success == false);

            return response;
        }


        /// <summary>
        /// 讀取改變本身ID號(不會回應)
        /// </summary>
        /// <returns>傳回主站新分配到的ID號。</returns>
        public Response_SlaveSolderingSend Read_Address_SlaveSolderingSend()
        {
            // Only listens: nothing is written first and the input buffer is not cleared, so any
            // bytes already queued are read as this message.
            Response_SlaveSolderingSend response = null;
            byte[] responseBytes;

            try
            {
                lock (_syncLock)
                {
                    // Response_SlaveSolderingSend格式為4個Bytes
                    responseBytes = Read(ResponseStartLength);
                }

                // Initialize checks the 0xFF lead byte and the CRC over the first two bytes.
                response = new Response_SlaveSolderingSend();
                response.Initialize(responseBytes);
            }
            catch (Exception exception)
            {
                // Handle expected exceptions here.
                if (exception is TimeoutException || exception is IOException
                    || exception is ArgumentNullException || exception is FormatException)
                {
                    // Rethrow exception if caller is not expecting a failure response.
                    throw;
                }
                // Rethrow exception if caller is not expecting a failure response.
                else
                {
                    throw;
                }
            }
            return response;
        }

        #region IDisposable Members

        /// <summary>
        /// 實作IDisposable之成員
        /// </summary>
        public virtual void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        /// <summary>
        /// 當要釋放記憶體時，釋放_serialPort資源。
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The port given to the constructor is passed to DisposableUtility.Dispose here,
                // and only on explicit disposal.
                DisposableUtility.Dispose(ref _serialPort);
            }
        }


        #region Private Methods
        /// <summary>
        /// 對序列號這專門的使用。
        /// </summary>
        /// <param name="request"></param>
        internal void SerialNumber_Write(RequestRead_SerialNumber request)
        {
            // Clearing unread input first keeps leftover bytes from an earlier or timed-out reply
            // from being read as the start of this one.
            _serialPort.DiscardInBuffer();

            byte[] writeBytes = request.Frame.ToArray();
            _serialPort.Write(writeBytes, 0, writeBytes.Length);
        }

        /// <summary>
        /// Same steps as SerialNumber_Write, for the common message type. The frame was built when
        /// the request was constructed.
        /// </summary>
        internal void Write(IModbusMessage request)
        {
            _serialPort.DiscardInBuffer();

            byte[] writeBytes = request.Frame.ToArray();
            _serialPort.Write(writeBytes, 0, writeBytes.Length);
        }

        /// <summary>
        /// 不打開會有bug，防止本身respone後，檢查得一直是之前正常respone的。
        /// </summary>
        /// <returns></returns>
        internal byte[] Read_ByResponse()
        {
            // Reads the header first because its fourth byte is the data length, then reads that
            // many data bytes plus two CRC bytes. For example, a length byte of 2 reads 4 more
            // bytes, giving an 8-byte frame.
            byte[] header = Read(ResponseStartLength);                       
            byte[] response = Read(header[ResponseStartLength - 1] + 2);
            return header.Concat(response).ToArray();
        }

        internal byte[] Read(int count)
        {
            // Blocks until exactly count bytes arrive, looping over partial reads. A
            // TimeoutException from SerialPort.Read abandons the partly filled buffer.
            byte[] bytes = new byte[count];
            int offset = 0;

            while (offset != count)
            {
                offset += _serialPort.Read(bytes, offset, count - offset);
            }
            
            return bytes;
        }

        /// <summary>
        /// 防止錯誤CRC
        /// </summary>
        /// <param name="responseBytes"></param>
        /// <returns></returns>
        internal bool CheckCrc(byte[] responseBytes)
        {            
            // 只要CRC放入判斷即可
            byte[] crcBytes = responseBytes.Slice(0, responseBytes.Length - 2).ToArray();

            // Everything except the last two bytes is hashed. The received and computed checksums
            // are compared as 16-bit values in host byte order.
            return (BitConverter.ToUInt16(responseBytes, responseBytes.Length - 2) ==
                 BitConverter.ToUInt16(QuickCrc.CalculateCrc(crcBytes), 0));
        }

        /// <summary>
        /// Each header field must echo the request. Any mismatch throws IOException, so
        /// Communication retries.
        /// </summary>
        internal void ValidateResponse(IModbusMessage request, IModbusMessage response)
        {
            if (request.SlaveAddress != response.SlaveAddress)
            {
                throw new IOException(
                    String.Format("Received response with unexpected Slave Address. Expected {0}, received {1}.", request.SlaveAddress,
                                  response.SlaveAddress));
            }

            if (request.FunctionCode != response.FunctionCode)
            {
                throw new IOException(
                    String.Format("Received response with unexpected Function Code. Expected {0}, received {1}.", request.FunctionCode,
                                  response.FunctionCode));
            }

            if (request.StartAddress != response.StartAddress)
            {
                throw new IOException(
                    String.Format("Received response with unexpected Start Address. Expected {0}, received {1}.", request.StartAddress,
                                  response.StartAddress));
            }

            if (request.DataLength != response.DataLength)
            {
                throw new IOException(
                    String.Format("Received response with unexpected Data Length. Expected {0}, received {1}.", request.DataLength,
                                  response.DataLength));
            }
        }

        /// <summary>
        /// Serial-number replies are matched on the address and all three function bytes, because
        /// they have no start address or length byte to check.
        /// </summary>
        internal void ValidateResponse_SerialNumber(IModbusSerialNumber request, IModbusSerialNumber response)
        {
            if (request.SlaveAddress != response.SlaveAddress)
            {
                throw new IOException(
                    String.Format("Received response with unexpected Slave Address. Expected {0}, received {1}.", request.SlaveAddress,
                                  response.SlaveAddress));
            }

            if (request.FunctionCode != response.FunctionCode)
            {
                throw new IOException(
                    String.Format("Received response with unexpected Function Code. Expected {0}, received {1}.", request.FunctionCode,
                                  response.FunctionCode));
            }

            if (request.FunctionCode2 != response.FunctionCode2)
            {
                throw new IOException(
                    String.Format("Received response with unexpected Function Code 2. Expected {0}, received {1}.", request.FunctionCode2,
                                  response.FunctionCode2));
            }

            if (request.FunctionCode3 != response.FunctionCode3)
            {
                throw new IOException(
                    String.Format("Received response with unexpected Function Code 3. Expected {0}, received {1}.", request.FunctionCode3,
                                  response.FunctionCode3));
            }
        }



        #endregion
    }
}
