// STAND-IN for the network's upstream DNS server, which pririrex.dns.exe forwards to: a UDP
// responder that answers A queries from the zone table it is given (lines "name address"),
// NXDOMAIN for other names and NOTIMP for other types. No query leaves this machine.
// Usage: mono UpstreamDns.exe <listenAddress> <zoneFile>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;

static class Program
{
    static void Main(string[] args)
    {
        var zone = File.ReadAllLines(args[1]).Select(l => l.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries))
            .Where(p => p.Length == 2).ToDictionary(p => p[0].TrimEnd('.').ToLowerInvariant(), p => IPAddress.Parse(p[1]), StringComparer.OrdinalIgnoreCase);
        using (var udp = new UdpClient(new IPEndPoint(IPAddress.Parse(args[0]), 53)))
        {
            Console.WriteLine($"UpstreamDns on {args[0]}:53 with {zone.Count} names");
            while (true)
            {
                var client = new IPEndPoint(IPAddress.Any, 0);
                byte[] query = udp.Receive(ref client);
                byte[] reply = Answer(query, zone);
                if (reply != null) udp.Send(reply, reply.Length, client);
            }
        }
    }

    static byte[] Answer(byte[] query, Dictionary<string, IPAddress> zone)
    {
        if (query.Length < 12) return null;
        int offset = 12;
        var labels = new List<string>();
        while (offset < query.Length && query[offset] != 0)
        {
            labels.Add(Encoding.ASCII.GetString(query, offset + 1, query[offset]));
            offset += query[offset] + 1;
        }
        int questionEnd = offset + 5;
        if (questionEnd > query.Length) return null;
        int type = query[offset + 1] << 8 | query[offset + 2];
        string name = string.Join(".", labels);
        Console.WriteLine($"query {name} type {type}");

        var reply = new List<byte>(query.Take(questionEnd));
        reply[2] = (byte)(0x80 | (query[2] & 0x79));          // response, same opcode and RD
        int rcode = type != 1 ? 4 : zone.ContainsKey(name) ? 0 : 3;
        reply[3] = (byte)(0x80 | rcode);                         // RA, rcode
        reply[6] = 0; reply[7] = (byte)(rcode == 0 ? 1 : 0);     // ANCOUNT
        reply[8] = reply[9] = reply[10] = reply[11] = 0;
        if (rcode == 0)
        {
            reply.AddRange(new byte[] { 0xC0, 12, 0, 1, 0, 1, 0, 0, 0, 60, 0, 4 });   // name pointer, A, IN, TTL 60
            reply.AddRange(zone[name].GetAddressBytes());
        }
        return reply.ToArray();
    }
}
