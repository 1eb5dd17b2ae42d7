using System;
using System.Collections.Generic;
using System.IO;

namespace Teldiag.Tests
{
    /// <summary>
    /// A protection device at the other end of the link: it checks every telegram the master sends,
    /// acknowledges a command or a reset of the link with "class 1 data waiting" and hands the
    /// answer that Answer builds for it to the next class 1 poll, then the Following replies, one a
    /// poll, each telegram before them telling that more class 1 data waits.
    /// </summary>
    internal class SimulatedDevice : IKomm
    {
        public const byte Address = 5;

        public readonly List<byte[]> Commands = new List<byte[]>();

        public Func<byte[], byte[]> Answer;

        public readonly Queue<byte[]> Following = new Queue<byte[]>();

        private readonly Queue<byte> output = new Queue<byte>();

        private byte[] pending;

        public override int WriteString(byte[] buffer, int bytesToWrite)
        {
            byte[] frame = new byte[bytesToWrite];
            Array.Copy(buffer, frame, bytesToWrite);
            if (frame[0] == 0x68)
            {
                if (frame[1] != bytesToWrite - 6 || frame[4 + frame[1]] != Sum(frame, 4, frame[1]) || frame[bytesToWrite - 1] != 0x16)
                {
                    throw new IOException("broken telegram " + BitConverter.ToString(frame));
                }
                Commands.Add(frame);
                pending = Answer(frame);
                Send(Fixed(0x20));
            }
            else if (frame[0] == 0x10)
            {
                if (frame[3] != Sum(frame, 1, 2))
                {
                    throw new IOException("broken telegram " + BitConverter.ToString(frame));
                }
                if ((frame[1] & 0x0F) == 7)
                {
                    Commands.Add(frame);
                    pending = Answer(frame);
                    Send(Fixed(0x20));
                }
                else if ((frame[1] & 0x0F) == 10 && pending != null)
                {
                    byte[] reply = pending;
                    pending = Following.Count > 0 ? Following.Dequeue() : null;
                    if (pending != null)
                    {
                        reply[4] |= 0x20;
                        reply[4 + reply[1]] = Sum(reply, 4, reply[1]);
                    }
                    Send(reply);
                }
                else
                {
                    Send(new byte[] { 0xE5 });
                }
            }
            return bytesToWrite;
        }

        public override int ReadString(byte[] buffer, int maxRead)
        {
            int count = 0;
            while (count < maxRead && output.Count > 0)
            {
                buffer[count++] = output.Dequeue();
            }
            return count;
        }

        public override void Close()
        {
        }

        private void Send(byte[] frame)
        {
            foreach (byte b in frame)
            {
                output.Enqueue(b);
            }
        }

        private static byte[] Fixed(byte control)
        {
            return new byte[] { 0x10, control, Address, (byte)(control + Address), 0x16 };
        }

        public static byte Sum(byte[] frame, int start, int count)
        {
            int sum = 0;
            for (int i = start; i < start + count; i++)
            {
                sum += frame[i];
            }
            return (byte)sum;
        }

        /// <summary>
        /// A user-data reply: 68 L L 68 C A TYP VSQ COT ADDR FUN INF data CS 16.
        /// </summary>
        public static byte[] Reply(byte typ, byte cot, byte fun, byte inf, params byte[] data)
        {
            int length = 8 + data.Length;
            byte[] frame = new byte[length + 6];
            frame[0] = 0x68;
            frame[1] = (byte)length;
            frame[2] = (byte)length;
            frame[3] = 0x68;
            frame[4] = 0x08;
            frame[5] = Address;
            frame[6] = typ;
            frame[7] = 0x81;
            frame[8] = cot;
            frame[9] = Address;
            frame[10] = fun;
            frame[11] = inf;
            Array.Copy(data, 0, frame, 12, data.Length);
            frame[4 + length] = Sum(frame, 4, length);
            frame[5 + length] = 0x16;
            return frame;
        }
    }
}
