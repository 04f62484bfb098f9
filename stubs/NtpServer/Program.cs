// STAND-IN for the NTP pool (pool.ntp.org, mapped to 127.0.0.1 by the scripts): answers each
// NTP client request on UDP 127.0.0.1:123 with this machine's clock, moved by the offset in
// seconds given as the first argument (0 when none), so a run can play a clock that is off.
// Usage: mono NtpServer.exe [offsetSeconds]
using System;
using System.Net;
using System.Net.Sockets;

static class Program
{
    static readonly DateTime Epoch = new DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc);

    static void Main(string[] args)
    {
        double offset = args.Length > 0 ? double.Parse(args[0]) : 0;
        using (var udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, 123)))
        {
            Console.WriteLine($"NtpServer on 127.0.0.1:123, offset {offset} s");
            while (true)
            {
                var client = new IPEndPoint(IPAddress.Any, 0);
                byte[] request = udp.Receive(ref client);
                if (request.Length < 48 || (request[0] & 7) != 3) continue;   // only client mode
                var reply = new byte[48];
                reply[0] = (byte)((request[0] & 0x38) | 4);                  // same version, server mode
                reply[1] = 2;                                                 // stratum
                Buffer.BlockCopy(request, 40, reply, 24, 8);                  // originate = client's transmit
                byte[] now = Timestamp(DateTime.UtcNow.AddSeconds(offset));
                Buffer.BlockCopy(now, 0, reply, 16, 8);                       // reference
                Buffer.BlockCopy(now, 0, reply, 32, 8);                       // receive
                Buffer.BlockCopy(now, 0, reply, 40, 8);                       // transmit
                udp.Send(reply, reply.Length, client);
            }
        }
    }

    static byte[] Timestamp(DateTime utc)
    {
        double seconds = (utc - Epoch).TotalSeconds;
        ulong value = ((ulong)Math.Floor(seconds) << 32) | (uint)((seconds - Math.Floor(seconds)) * 4294967296.0);
        byte[] bytes = BitConverter.GetBytes(value);
        Array.Reverse(bytes);                                                 // network byte order
        return bytes;
    }
}
