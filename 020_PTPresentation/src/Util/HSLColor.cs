/*
 * Converts RGB colours to hue, saturation and luminosity and back, so a caller can change only the
 * luminosity. Also gives two helpers for choosing colours: a perceived-brightness measure and a
 * dominant-colour estimate for bitmaps.
 */
using System;
using System.Windows.Media;

namespace PTPresentation.Util
{
    /// <summary>A colour as hue, saturation and luminosity, each on the 0..240 scale of the Windows colour dialog.</summary>
    public class HSLColor
    {
        const double Scale = 240.0;
        double hue, saturation, luminosity;

        public HSLColor(int red, int green, int blue)
        {
            double r = red / 255.0, g = green / 255.0, b = blue / 255.0;
            double max = Math.Max(r, Math.Max(g, b)), min = Math.Min(r, Math.Min(g, b));
            // Pure red (255, 0, 0) gives max 1, min 0, l 0.5, s 1 and h 0, stored as hue 0,
            // saturation 240 and luminosity 120; any grey keeps h and s at 0.
            double h = 0, s = 0, l = (max + min) / 2;
            if (max != min)
            {
                double d = max - min;
                s = l > 0.5 ? d / (2 - max - min) : d / (max + min);
                h = max == r ? (g - b) / d + (g < b ? 6 : 0) : max == g ? (b - r) / d + 2 : (r - g) / d + 4;
                h /= 6;
            }
            hue = h * Scale;
            saturation = s * Scale;
            luminosity = l * Scale;
        }

        public double Luminosity
        {
            get { return luminosity; }
            // Clamped to 0..240, so callers can add or subtract freely without leaving the scale.
            set { luminosity = Math.Max(0, Math.Min(Scale, value)); }
        }

        public static explicit operator Color(HSLColor c)
        {
            double h = c.hue / Scale, s = c.saturation / Scale, l = c.luminosity / Scale;
            if (s == 0)
            {
                byte v = (byte)Math.Round(l * 255);
                return Color.FromRgb(v, v, v);
            }
            // Hue 0, saturation 240 and luminosity 120 give q 1 and p 0, so the channels come out
            // as 255, 0, 0 again.
            double q = l < 0.5 ? l * (1 + s) : l + s - l * s, p = 2 * l - q;
            return Color.FromRgb(Channel(p, q, h + 1 / 3.0), Channel(p, q, h), Channel(p, q, h - 1 / 3.0));
        }

        static byte Channel(double p, double q, double t)
        {
            // Brings the hue back into 0..1 after the ±1/3 shift applied for the red and blue
            // channels.
            if (t < 0) t += 1;
            if (t > 1) t -= 1;
            double v = t < 1 / 6.0 ? p + (q - p) * 6 * t : t < 0.5 ? q : t < 2 / 3.0 ? p + (q - p) * (2 / 3.0 - t) * 6 : p;
            return (byte)Math.Round(v * 255);
        }

        /// <summary>Brightness as the eye sees it, 0..255.</summary>
        public static int PerceivedBrightness(Color c)
        {
            // Weights green most and blue least; white gives the square root of 255² × 1.0, which
            // is 255.
            return (int)Math.Sqrt(c.R * c.R * .241 + c.G * c.G * .691 + c.B * c.B * .068);
        }

        /// <summary>The most frequent colour of the image, counted on a coarse grid of colours and pixels.</summary>
        public static Color getDominantColor(System.Drawing.Bitmap bitmap)
        {
            var counts = new System.Collections.Generic.Dictionary<int, int[]>();
            // Samples every step-th pixel on both axes, so a 1000×500 image uses a step of 5.
            int step = Math.Max(1, Math.Min(bitmap.Width, bitmap.Height) / 100);
            for (int x = 0; x < bitmap.Width; x += step)
                for (int y = 0; y < bitmap.Height; y += step)
                {
                    var p = bitmap.GetPixel(x, y);
                    // Keeps the top four bits of each channel, so colours fall into 4096 buckets;
                    // each bucket also sums the real channel values, so the result is the average
                    // colour of its bucket.
                    int key = (p.R >> 4) << 8 | (p.G >> 4) << 4 | (p.B >> 4);
                    if (!counts.TryGetValue(key, out var sum)) counts[key] = sum = new int[4];
                    sum[0]++; sum[1] += p.R; sum[2] += p.G; sum[3] += p.B;
                }
            int[] best = null;
            foreach (var sum in counts.Values)
                if (best == null || sum[0] > best[0]) best = sum;
            return best == null ? Colors.Gray : Color.FromRgb((byte)(best[1] / best[0]), (byte)(best[2] / best[0]), (byte)(best[3] / best[0]));
        }
    }
}
