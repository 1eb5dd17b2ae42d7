namespace SYRAVIO.Comm
{
    public class T9BIT
    {
        private int m_Com;

        public byte m_DataBits = 8;

        public byte m_StopBits = 1;

        public T9BIT(int Com)
        {
            m_Com = Com;
        }

        public T9BIT(int Com, byte nDataBits, byte nStopBits)
        {
            // These are kept only so SetParity can resend the data and stop bits unchanged with
            // each parity change.
            m_DataBits = nDataBits;
            m_StopBits = nStopBits;
            m_Com = Com;
        }

        //Wait for transmit queue to finish transmitting.

        //Parameters:
        //dwCount - it specifies the charcter in the transmit queue.
        //        In other words, it checks the transmit queue until 
        //        the dwCount characters is transmitted out. If the number of
        //        characters in queue is less than dwCount, it checks all the
        //        characters are transmitted.
        private void WaitBufferClear(int dwCount)
        {
            // With a count of zero the method returns at once without checking the buffers.
            if(dwCount == 0)
            {
                return;
            }
            // Timeout is the character time multiplied by dwCount and divided by 10000. For
            // example, a char time of 10417 and dwCount 20 gives 20. Integer division makes short
            // waits 0, so the loop then ends as soon as both buffers are empty.
            int timeout = SuperCom.ComGetCharTime(m_Com) * dwCount / 10000;
            int fisClock = SuperCom.ComGetSysTime();
            // This is a busy spin with no sleep. It only exits once the software queue and the
            // hardware buffer are both empty and the elapsed time has passed the timeout, so a
            // queue that never drains keeps it spinning.
            do
            {
            } while (SuperCom.ComBufCount(m_Com, 1) > 0 || SuperCom.ComHWBufCount(m_Com, 1) > 0 || SuperCom.ComGetElapsedTime(fisClock) <= timeout);
            return;
        }

        public int WaitTXBuffer()
        {
            int fisClock = SuperCom.ComGetSysTime();
            // One is added to the count so the wait is never zero, even when the software queue is
            // already empty and bytes may still sit in the hardware buffer.
            WaitBufferClear(SuperCom.ComBufCount(m_Com, 1) + 1);
            // This returns the time spent waiting, measured from before the queue was read.
            return SuperCom.ComGetElapsedTime(fisClock);
        }

        private void SetParity(byte cParity)
        {
            SuperCom.ComSetDataStopParity(m_Com, m_DataBits, m_StopBits, cParity);//시리얼포트에서 정의
        }

        // 바이트단위로 데이터를 전송 9bit
        // pBuffer : 전송 데이터, dwAmount : 전송데이터 갯수
        // 시리얼포트 객체의 TXPacket9Bit를 이용하여, 마스터 모드바이트를 boolean중복연산을 통하여 패리티 비트(T9Bit 형식)로 삽입 
        public int TXPacket9Bit(byte[] pBuffer, int dwAmount, int OneChTimeOut)
        {
            return SuperCom.RS_TXPacket9Bit(m_Com, pBuffer, dwAmount, OneChTimeOut);
        }

        // 바이트단위로 데이터를 전송 9bit 한바이트만 변경해서(slave address byte) 전송 가능함.
        // pBuffer : 전송 데이터, dwAmount : 전송데이터 갯수 , nPosOfModeByte : mode byte 삽입 위치(마지막에 넣을 때 -1) 
        // 시리얼포트 객체의 TXPacket9Bit를 이용하여, 마스터 모드바이트를 boolean중복연산을 통하여 패리티 비트(T9Bit 형식)로 삽입 
        public int TXPacket9BitCond(byte[] pBuffer, int dwAmount, int OneChTimeOut, int nPosOfModeByte)
        {
            return SuperCom.RS_TXPacket9BitCond(m_Com, pBuffer, dwAmount, OneChTimeOut, nPosOfModeByte);
        }
    }
}
