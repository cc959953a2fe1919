/*
 * Drives the keyLED assistant from the command line. "assist" builds the 64 pad and 32 MC editor
 * buttons, passes each hex argument to NewHandler.DoAssist as an incoming message, then prints
 * every button that got a Tag along with its colour. "keyled" loads a script file and prints its
 * keyLED text. Both modes return 0, and any other argument shape prints the usage line and returns
 * 2.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using DaldeVio.RalvoBex.keyLEDAssistant;
using DaldeVio.RalvoBex.keyLEDAssistant.FrameFocused;
using NAudio.Midi;

// Plays the keyLED assistant's caller:
//   assist <LaunchpadType> <velocity> <message>...   e.g. assist LaunchpadMK2 5 905105
//   keyled <script.xml> [chain]
internal static class Program
{
    private static int Main(string[] args)
    {
        if (args.Length >= 3 && args[0] == "assist")
        {
            Console.WriteLine("keyLED assistant " + NewHandler.GetVersion());
            var buttons = new Dictionary<string, Button>();
            for (int x = 1; x <= 8; x++)
                for (int y = 1; y <= 8; y++)
                    buttons["lededit_" + x + y] = new Button();
            for (int mc = 1; mc <= 32; mc++)
                buttons["lededit_mc" + mc] = new Button();
            var device = new MidiOut(0);
            // Enum.Parse matches the model name case-sensitively and throws on an unknown name, so
            // the argument must be spelled exactly as the enum member.
            var launchpad = (NewHandler.LaunchpadType)Enum.Parse(typeof(NewHandler.LaunchpadType), args[1]);
            var handler = new NewHandler(ref buttons, int.Parse(args[2]), ref device, launchpad);
            for (int i = 3; i < args.Length; i++)
            {
                // A MidiIn packs the bytes of a message with the status in the lowest byte.
                int raw = 0;
                // Byte b lands at bits 8b upward, so "905105" becomes 0x90 | 0x51 << 8 | 0x05 <<
                // 16 = 0x055190; an odd trailing digit is dropped by the halving.
                for (int b = 0; b < args[i].Length / 2; b++)
                    raw |= Convert.ToInt32(args[i].Substring(b * 2, 2), 16) << (8 * b);
                handler.DoAssist(new MidiInMessageEventArgs(raw, 0));
            }
            device.Dispose();
            foreach (var button in buttons)
                if (button.Value.Tag != null)
                    Console.WriteLine("{0} {1} #{2:X2}{3:X2}{4:X2}", button.Key, button.Value.Tag, button.Value.BackColor.R, button.Value.BackColor.G, button.Value.BackColor.B);
            return 0;
        }

        if ((args.Length == 2 || args.Length == 3) && args[0] == "keyled")
        {
            var script = new FFScript(args[1]);
            Console.Write(args.Length == 3 ? script.Convert2keyLED(int.Parse(args[2])) : script.Convert2keyLED());
            return 0;
        }

        Console.Error.WriteLine("usage: assist <LaunchpadType> <velocity> <message>... | keyled <script.xml> [chain]");
        return 2;
    }
}
