// Stand-in for the 3D laser measuring and pointing instrument that 011's Disto3D drives on a serial port. It
// speaks on standard input and output, so socat puts it on a pseudo-terminal that the program opens as its port:
//     socat pty,raw,echo=0,link=/tmp/disto3d EXEC:"mono Disto3DInstrument.exe"
// It simulates an instrument standing in a room (a box 8 x 6 x 3 m; the instrument's own system has its origin
// at the instrument, 2 m, 1.5 m and 1.2 m from the walls at its back, right and floor): a laser point that pan
// and tilt move, and the distance to where it hits. Messages are text lines ended by CR LF (Disto3D.vb):
//     GSI 0|1, LASER 0|1, COMP 0|1|2 -> OK      MEAS -> MEAS pan tilt distance      ANG? -> ANG pan tilt
//     MOVE dpan dtilt, GOTO pan tilt -> ANG pan tilt                                  other -> ERR text
// Angles in degrees (pan counterclockwise from the x axis, tilt up from the horizontal, kept within -90..90),
// distances in metres. Each message and the instrument's state go to standard error.
using System;
using System.Globalization;
using System.IO;
using System.Text;

static class Disto3DInstrument
{
    static readonly double[] RoomMin = { -2.0, -1.5, -1.2 };
    static readonly double[] RoomMax = { 6.0, 4.5, 1.8 };

    static double pan, tilt;
    static bool laser, gsi;
    static int compensator;

    static void Main()
    {
        var input = new StreamReader(Console.OpenStandardInput(), Encoding.ASCII);
        var output = Console.OpenStandardOutput();
        string line;
        while ((line = input.ReadLine()) != null)
        {
            line = line.Trim();
            if (line.Length == 0) continue;
            string reply = Answer(line.Split(' '));
            var bytes = Encoding.ASCII.GetBytes(reply + "\r\n");
            output.Write(bytes, 0, bytes.Length);
            output.Flush();
            Console.Error.WriteLine("> {0}  < {1}  [laser {2}, GSI {3}, compensator {4}, pan {5}, tilt {6}, laser point {7}]",
                line, reply, laser ? "on" : "off", gsi ? "on" : "off", new[] { "off", "on", "fine" }[compensator],
                N(pan), N(tilt), Point());
        }
    }

    static string Answer(string[] w)
    {
        double a = 0, b = 0;
        bool numbers = w.Length == 3 && double.TryParse(w[1], NumberStyles.Float, CultureInfo.InvariantCulture, out a)
                       && double.TryParse(w[2], NumberStyles.Float, CultureInfo.InvariantCulture, out b);
        switch (w[0])
        {
            case "GSI" when w.Length == 2 && (w[1] == "0" || w[1] == "1"):
                gsi = w[1] == "1";
                return "OK";
            case "LASER" when w.Length == 2 && (w[1] == "0" || w[1] == "1"):
                laser = w[1] == "1";
                return "OK";
            case "COMP" when w.Length == 2 && (w[1] == "0" || w[1] == "1" || w[1] == "2"):
                compensator = w[1][0] - '0';
                return "OK";
            case "MEAS" when w.Length == 1:
                return "MEAS " + N(pan) + " " + N(tilt) + " " + N(Distance());
            case "ANG?" when w.Length == 1:
                return "ANG " + N(pan) + " " + N(tilt);
            case "MOVE" when numbers:
                Turn(pan + a, tilt + b);
                return "ANG " + N(pan) + " " + N(tilt);
            case "GOTO" when numbers:
                Turn(a, b);
                return "ANG " + N(pan) + " " + N(tilt);
        }
        return "ERR unknown message";
    }

    static void Turn(double newPan, double newTilt)
    {
        pan = ((newPan % 360.0) + 360.0) % 360.0;
        tilt = Math.Max(-90.0, Math.Min(90.0, newTilt));
    }

    static double[] Direction()
    {
        double p = pan * Math.PI / 180.0, t = tilt * Math.PI / 180.0;
        return new[] { Math.Cos(t) * Math.Cos(p), Math.Cos(t) * Math.Sin(p), Math.Sin(t) };
    }

    // Distance from the instrument to the first wall, floor or ceiling along the laser.
    static double Distance()
    {
        var d = Direction();
        double best = double.MaxValue;
        for (int i = 0; i < 3; i++)
        {
            if (d[i] > 1e-12) best = Math.Min(best, RoomMax[i] / d[i]);
            if (d[i] < -1e-12) best = Math.Min(best, RoomMin[i] / d[i]);
        }
        return best;
    }

    static string Point()
    {
        var d = Direction();
        double s = Distance();
        return "(" + N(d[0] * s) + ", " + N(d[1] * s) + ", " + N(d[2] * s) + ")";
    }

    static string N(double v) => v.ToString("0.0000", CultureInfo.InvariantCulture);
}
