// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: the braille line. It holds CellCount cells (NT_BRAILLE_CELLS, default 40) and writes the whole line to
// standard output as Unicode braille (U+2800 + dots) whenever it changes, from whatever thread sets the dots.
using System;
using System.Text;

namespace VarioLib
{
    public class Braille : IDisposable
    {
        public delegate void OnDisplayKeysEventHandler(int Keys, long TimeStamp);
        public delegate void OnSensorEventHandler(short Sensor, long TimeStamp);
        public delegate void OnBrailleKeysEventHandler(int Keys, long TimeStamp);
        public delegate void OnJoystickEventHandler(int Direction, long TimeStamp);
        public delegate void OnKeyEventHandler(int Keys, long TimeStamp);

        /// <summary>Keys of an external display: the internal keyboard comes through VarioUltraInputEx.</summary>
        public event OnDisplayKeysEventHandler OnDisplayKeys;
        public event OnSensorEventHandler OnSensor;
        public event OnBrailleKeysEventHandler OnBrailleKeys;
        public event OnJoystickEventHandler OnJoystick;
        public event OnKeyEventHandler OnKey;

        readonly byte[] cells;
        string shown = "";

        public Braille(string device, string port)
        {
            int n;
            if (!int.TryParse(Host.Setting("NT_BRAILLE_CELLS", "40"), out n) || n < 1) n = 40;
            cells = new byte[n];
        }

        public int CellCount { get { return cells.Length; } }

        public int DotPressurePercent { get; set; } = 50;

        public bool IsCalibrated { get { return true; } }

        public void SetDots(byte[] dots)
        {
            SetDots(dots, 0);
        }

        /// <summary>Sets the cells from index on (what lies beyond the line is dropped) and shows the line.</summary>
        public void SetDots(byte[] dots, int index)
        {
            lock (cells)
            {
                for (int i = 0; i < dots.Length && index + i < cells.Length; i++)
                    if (index + i >= 0) cells[index + i] = dots[i];
                StringBuilder sb = new StringBuilder(cells.Length);
                foreach (byte b in cells) sb.Append((char)(0x2800 + b));
                string line = sb.ToString();
                if (line == shown) return;
                shown = line;
                Host.Line("braille: " + line);
            }
        }

        public void Dispose()
        {
        }
    }
}
