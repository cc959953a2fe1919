/*
 * Maps a Launchpad velocity to its colour as six hex digits by a plain lookup in a fixed 128-entry
 * table, with no other state.
 */
namespace UKLE.DaldeVio.Unitor
{
    public class ColorLibrary
    {
        /// <summary>
        /// The Launchpad's colour of each velocity 0-127, as HTML hex (RRGGBB).
        /// </summary>
        private static readonly string[] Palette =
            {
                "000000", "1C1C1C", "7C7C7C", "FCFCFC", "FF4E48", "FE0A00", "5A0000", "180002",
                "FFBC63", "FF5700", "5A1D00", "241802", "FDFD21", "FDFD00", "585800", "181800",
                "81FD2B", "40FD01", "165800", "132801", "35FD2B", "00FE00", "005801", "001800",
                "35FC47", "00FE00", "005801", "001800", "32FD7F", "00FD3A", "015814", "001C0E",
                "2FFCB1", "00FB91", "015732", "011810", "39BEFF", "00A7FF", "014051", "001018",
                "4186FF", "0050FF", "011A5A", "010619", "4747FF", "0000FE", "00005A", "000018",
                "8347FF", "5000FF", "160067", "0A0032", "FF48FE", "FF00FE", "5A005A", "180018",
                "FB4E83", "FF0753", "5A021B", "210110", "FF1901", "9A3500", "7A5101", "3E6500",
                "013800", "005432", "00537F", "0000FE", "01444D", "1A00D1", "7C7C7C", "202020",
                "FF0A00", "BAFD00", "ACEC00", "56FD00", "008800", "01FC7B", "00A7FF", "021AFF",
                "3500FF", "7800FF", "B4177E", "412000", "FF4A01", "82E100", "66FD00", "00FE00",
                "00FE00", "45FD61", "01FBCB", "5086FF", "274DC8", "847AED", "D30CFF", "FF065A",
                "FF7D01", "B8B100", "8AFD00", "815D00", "3A2802", "0D4C05", "005037", "131429",
                "101F5A", "6A3C18", "AC0401", "E15136", "DC6900", "FEE100", "99E101", "60B500",
                "1B1C31", "DCFD54", "76FBB9", "9698FF", "8B62FF", "404040", "747474", "DEFCFC",
                "A20401", "340100", "00D201", "004101", "B8B100", "3C3000", "B45D00", "4C1300"
            };

        /// <summary>
        /// Parses the text and indexes the table, so "5" gives "FE0A00" and "72" gives "FF0A00",
        /// with no leading # added. int.Parse accepts surrounding white space and a sign, but
        /// throws FormatException on text that is not an integer. A value outside 0-127 makes the
        /// array lookup throw IndexOutOfRangeException.
        /// </summary>
        public static string Velo2HTML(string velocity)
        {
            return Palette[int.Parse(velocity)];
        }
    }
}
