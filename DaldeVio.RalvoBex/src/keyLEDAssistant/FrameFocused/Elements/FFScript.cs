/*
 * Plain data holders for one frame of LED data: FFScriptFrame keeps grid LEDs and side-button LEDs
 * in two separate lists of FFScriptLED.
 */
using System.Collections.Generic;

namespace DaldeVio.RalvoBex.keyLEDAssistant.FrameFocused.Elements
{
    public class FFScriptLED
    {
        /// <summary>
        /// Grid coordinates; for a side-button LED x stays 0 and y carries the MC number.
        /// </summary>
        public int x, y;
        public bool isMC;
        public bool pulse;
        public int velocity;



        /// <summary>
        /// You don't need to specify the isMC to use this.
        /// </summary>
        public FFScriptLED(int x_, int y_, int velocity_, bool pulse_ = false)
        {
            x = x_;
            y = y_;
            velocity = velocity_;
            pulse = pulse_;
        }



        /// <summary>
        /// This constructor is for only MC LED
        /// </summary>
        public FFScriptLED(int mccode, int velocity_)
        {
            // Of the constructors, only this one sets isMC; the others leave it false.
            isMC = true;
            y = mccode;
            velocity = velocity_;
        }


        public FFScriptLED() { }
    }

    public class FFScriptFrame
    {
        public List<FFScriptLED> LED88Pad;
        public List<FFScriptLED> LEDMCPad;


        /// <summary>
        /// Keeps the given lists by reference; the parameterless constructor starts with two empty
        /// lists instead.
        /// </summary>
        public FFScriptFrame(List<FFScriptLED> pad88data, List<FFScriptLED> padmc32data)
        {
            LED88Pad = pad88data;
            LEDMCPad = padmc32data;
        }


        public FFScriptFrame()
        {
            LED88Pad = new List<FFScriptLED>();
            LEDMCPad = new List<FFScriptLED>();
        }
    }
}
