/*
 * Tests the "UEB grade 2" entry of the program's translator list. A sentence must contract to the
 * expected cells and decontract back to the same print, with the braille and print contexts set.
 * The indexed variants must also move a cursor between print and braille positions. The static
 * constructor runs nt.Config's non-public init by reflection, once, before any test builds a
 * translator.
 */
using System.Linq;
using System.Reflection;
using nt.BrailleCoding;
using Xunit;

namespace ntGrade2_Liblouis.Tests
{
    public class TranslatorsTests
    {
        const string Print = "The house and the child.";
        const string Grade2 = "⠠⠮ ⠓⠳⠎⠑ ⠯ ⠮ ⠡⠲"; // what liblouis' en-ueb-g2.ctb gives

        static TranslatorsTests()
        {
            // The program's start reads Config first; its device language picks Localize\1033\Liblouis.xml.
            typeof(nt.Config).GetMethod("init", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, null);
        }

        static BrailleCodeObject UebGrade2()
        {
            // Single throws unless exactly one translator's ToString is "UEB grade 2", so a
            // missing or doubled entry fails here.
            return new Translators().GetTranslators().Single(t => t.ToString() == "UEB grade 2");
        }

        [Fact]
        public void ContractsASentenceToGradeTwoAndBack()
        {
            BrailleCodeObject g2 = UebGrade2();
            BrailleString braille = g2.Contract(Print, true);
            Assert.Equal(Grade2, braille.content);
            Assert.Equal(enContext.braille, braille.Context);
            BrailleString print = g2.Decontract(braille.content);
            Assert.Equal(Print, print.content);
            Assert.Equal(enContext.print, print.Context);

            // A dozen wordsign cells back-translate to far more than three times their length.
            string words = string.Join(" ", Enumerable.Repeat("knowledge", 12));
            // The round trip must give back all twelve words, with the eleven spaces, unchanged.
            Assert.Equal(words, g2.Decontract(g2.Contract(words, true).content).content);
        }

        [Fact]
        public void ContractsAndDecontractsWithIndexes()
        {
            BrailleCodeObject g2 = UebGrade2();
            int[] outPos = null, inPos = null;
            int cursor = 4; // on the h of "house"
            BrailleString braille = g2.ContractWithIndexes(Print, true, ref outPos, ref inPos, ref cursor, null, 0);
            Assert.Equal(Grade2, braille.content);
            // The cursor comes back by reference as a braille index: print index 4 becomes 3, the
            // first cell after the first space in Grade2.
            Assert.Equal(3, cursor);
            // outPos has an entry one past the last print character, and that entry maps to the
            // braille length.
            Assert.Equal(braille.content.Length, outPos[Print.Length]);
            byte[] typeform = null;
            // The same outPos, inPos and cursor go back in by reference, and decontraction maps
            // the cursor from braille 3 back to print 4.
            BrailleString print = g2.DecontractWithIndexes(braille.content, g2.BrlCuID, ref outPos, ref inPos, ref cursor, ref typeform, 0);
            Assert.Equal(Print, print.content);
            Assert.Equal(4, cursor);

            string words = string.Join(" ", Enumerable.Repeat("knowledge", 12));
            // The arrays and cursor from the first round are passed in again for a longer text;
            // only the text is asserted.
            braille = g2.ContractWithIndexes(words, true, ref outPos, ref inPos, ref cursor, null, 0);
            print = g2.DecontractWithIndexes(braille.content, g2.BrlCuID, ref outPos, ref inPos, ref cursor, ref typeform, 0);
            Assert.Equal(words, print.content);
        }
    }
}
