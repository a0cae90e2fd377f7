/*
 * Wraps the Liblouis native library as braille translators configured from Liblouis.xml.
 * TrData.init loads one TrData per enabled Liblouis element into a static list, and
 * Translators.init and GetTranslators each wrap that list once, as nt.GradeTwo or
 * BrailleCodeObject instances whose delegates call back into TrData and into this class's helpers.
 * Forward translation turns bridge whitespace back into spaces, calls the native library, then
 * converts its ASCII braille to Unicode braille through the built-in BRF table or a
 * BrailleTableObject. Back translation runs the other way. A native result of 0 makes each wrapper
 * return its input instead.
 */
using System;
using System.Collections;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Schema;
using static nt.Strings;
using nt.BrailleCoding;
namespace ntGrade2_Liblouis
{
	public class Translators
	{
		/// <summary>
		/// All four imports resolve from this native library; outlen is the capacity of outbuf, and
		/// every caller treats a return value of 0 as a failed translation.
		/// </summary>
		const string LiblouisUEB_dll = "Liblouis_31.dll";
		[System.Runtime.InteropServices.DllImport(LiblouisUEB_dll)]
		static extern int CoreTranslateStringWithParams
		(
		[System.Runtime.InteropServices.In]string instrTablePath,
		[System.Runtime.InteropServices.In]string inbuf,
		[System.Runtime.InteropServices.Out]StringBuilder outbuf,
		int outlen,
		int formtypePara,
		int modePara);

		[System.Runtime.InteropServices.DllImport(LiblouisUEB_dll)]
		static extern int CoreBackTranslateStringWithParams
		(
		[System.Runtime.InteropServices.In]string instrTablePath,
		[System.Runtime.InteropServices.In]string inbuf,
		[System.Runtime.InteropServices.Out]StringBuilder outbuf,
		int outlen,
		int formtypePara,
		int modePara);

		[System.Runtime.InteropServices.DllImport(LiblouisUEB_dll)]
		static extern int CoreForwardTranslate
		(
		[System.Runtime.InteropServices.In]string instrTablePath,
		[System.Runtime.InteropServices.In]string inbuf,
		[System.Runtime.InteropServices.Out]StringBuilder outbuf,
		int outlen,
		[System.Runtime.InteropServices.In] byte[] typeform,
		[System.Runtime.InteropServices.Out]int[] outputPos,
		[System.Runtime.InteropServices.Out]int[] inputPos,
		ref int cursorPos,
		int mode);

		[System.Runtime.InteropServices.DllImport(LiblouisUEB_dll)]
		static extern int CoreBackTranslate
		(
		[System.Runtime.InteropServices.In]string instrTablePath,
		[System.Runtime.InteropServices.In]string inbuf,
		[System.Runtime.InteropServices.Out]StringBuilder outbuf,
		int outlen,
		[System.Runtime.InteropServices.Out] byte[] typeform,
		[System.Runtime.InteropServices.Out]int[] outputPos,
		[System.Runtime.InteropServices.Out]int[] inputPos,
		ref int cursorPos,
		int mode);

		/// <summary>
		/// Both lists are built lazily on first request and then reused, so later changes to
		/// TrData.List are not seen.
		/// </summary>
		ArrayList MyTranslators;
		List<BrailleCodeObject> MyBrlTranslators;
		public ArrayList init() 
		{
			if (MyTranslators == null) 
			{
				MyTranslators = new ArrayList();
				TrData.init();
				foreach (TrData t in TrData.List) 
				{
					// The nt.GradeTwo form uses the per-table ParseBeforeContraction, which
					// pre-parses only for LCID 1033 grade 1 or grade 2.
					MyTranslators.Add(new nt.GradeTwo(t.TranslatorName, t.canContract, t.canDeontract, true, new nt.GradeTwo.fnContract(t.Contract), new nt.GradeTwo.fnDecontract(t.Decontract), new nt.GradeTwo.fnParseBeforeContract(t.ParseBeforeContraction)));
				}
			}
			return MyTranslators;
		}

		public List<BrailleCodeObject> GetTranslators() 
		{
			if (MyBrlTranslators == null) 
			{
				MyBrlTranslators = new List<BrailleCodeObject>();
				TrData.init();
				foreach (TrData t in TrData.List) 
				{
					try 
					{
						// A grade other than 1 or 2 leaves the code at 0.
						enBrailleCodes gr = 0;
						if (t.Grade == 1)
							gr = enBrailleCodes.grade1;
						else if (t.Grade == 2)
							gr = enBrailleCodes.grade2;
						BrailleCultureID ID = new BrailleCultureID(t.LCID, gr);
						string dots = "6-dot";
						if (t.Dots == 8)
							dots = "8-dot";
						// Each placeholder is replaced textually, so every element gets the same
						// name and language attribute.
						string xml = "<TranslatorName Language=\"_LCID_\">_NAME_</TranslatorName><BrailleCodeName Language=\"_LCID_\">_NAME_</BrailleCodeName><FriendlyName Language=\"_LCID_\">_NAME_</FriendlyName><CultureName Language=\"_LCID_\">_CULTURE_</CultureName><Width>_DOTS_</Width>";
						xml = xml.Replace("_LCID_", t.LCID.ToString());
						xml = xml.Replace("_NAME_", t.TranslatorName);
						xml = xml.Replace("_CULTURE_", ID.MajorLanguageName);
						xml = xml.Replace("_DOTS_", dots);
						// Unlike the nt.GradeTwo form, this one uses the static grade 2
						// ParseBeforeContract for every table, whatever its language or grade.
						BrailleCodeObject bo = BrailleCodeObject.Create(
							xml, 
							ID, 
							new BrailleCodeObject.fnContract(t.Contract_bo), 
							new BrailleCodeObject.fnDecontract(t.Decontract_bo),
							new BrailleCodeObject.fnContractWithIndexes(t.ContractWithIndexes),
							new BrailleCodeObject.fnDecontractWithIndexes(t.DeContractWithIndexes),
							null, //fnSpellBraille
							new BrailleCodeObject.fnAsciiBrailleToUnicodeBraille(t.AsciiBrailleToUnicode),
							new BrailleCodeObject.fnUnicodeBrailleToAsciiBraille(t.UnicodeBrailleToAscii),
							new BrailleCodeObject.fnCanContractString(this.IsSuitableForPrintToBraille),
							new BrailleCodeObject.fnIsSentenceEnd(this.G2IsEndSentence),
							new BrailleCodeObject.fnParseBeforeContract(ParseBeforeContract),
							new BrailleCodeObject.fnCorrectNumericString(this.CorrectNumericString), 
							new BrailleCodeObject.fnCorrectAutocapitalString(this.CorrectAutocapitalString)
						);
						// An exception anywhere above drops only this entry and moves on to the
						// next TrData.
						MyBrlTranslators.Add(bo);
					}
					catch 
					{
					}
				}
			}
			return MyBrlTranslators;
		}

		static char bridgeWhitespace = BrailleCodeObject.bridgeWhitespace;
		static string removeBridgeWhitespaces(string text) 
		{
			// Pre-parsing joins words with bridge whitespace; the native tables get ordinary
			// spaces instead.
			text = text.Replace(BrailleCodeObject.bridgeWhitespace, ' ');
			return text;
		}
		public static string ParseBeforeContractG1(string text) 
		{
			string s = ParseBefContr_Capitalization(text);
			return s;
		}
		/// <summary>
		/// Joins runs of three or more whitespace-separated tokens that contain no lowercase
		/// letter. Tokens with no letters, such as digits, also count. The list stores a token's
		/// start index, or -i-1 when it has a lowercase letter, so a token at index 0 is still
		/// distinguishable (-1). Example: "SEE THE BIG dog" gives [0,4,8,-13]. The run 0,4,8 has
		/// length 3, so the spaces at 3 and 7 become bridge whitespace and the one before "dog"
		/// stays.
		/// </summary>
		private static string ParseBefContr_Capitalization(string text) 
		{
			char[] ch = text.ToCharArray();
			List<int> lst = new List<int>();
			int i = 0;
			int end = ch.Length;
			while (i < end) 
			{
				while (i < end && char.IsWhiteSpace(ch[i]))
					i++;
				bool allUpper = true;
				int j = i;
				for (; (j < end) && (!char.IsWhiteSpace(ch[j])); j++) 
				{
					if (char.IsLower(ch[j]))
						allUpper = false;
				}
				if (i < end) 
				{
					if (allUpper)
						lst.Add(i);
					else
						lst.Add(-i - 1);
				}
				i = j;
			}
			int start = 0;
			int count = lst.Count;
			while (start < count) 
			{
				while (start < count && lst[start] < 0)
					start++;
				int n = start;
				for (; (start < count) && (lst[start] >= 0); start++) 
				{
				}
				// Only whitespace before the second and later tokens of a run is replaced, walking
				// back from each token start over every whitespace character.
				if (start - n >= 3) 
				{
					//set bridgeWhitespaces
					for (int k = n + 1; k < start; k++) 
					{
						i = lst[k] - 1;
						for (; i >= 0 && char.IsWhiteSpace(ch[i]); i--)
							ch[i] = bridgeWhitespace;
					}
				}
			}

			return new string(ch);
		}

		/// <summary>
		/// Matched exactly after the first letter is lowercased, so "The" matches only when it does
		/// not follow another joined or prefix word.
		/// </summary>
		static string[] joinedWords = new string[] {"a", "and", "for", "of", "the", "with"};
		static string[] prefixWords = new string[] {"to", "by", "into"};

		/// <summary>
		/// Walks space-separated words and bridges the spaces before a word when the previous word
		/// was a prefix word, or when both it and the previous word are joined words. For "and the
		/// cat", "and" sets bPrevWholeWord, so the space before "the" becomes bridge whitespace and
		/// the one before "cat" stays. For "to be", the space after "to" is bridged. The
		/// capitalization pass then runs on the result.
		/// </summary>
		public static string ParseBeforeContract(string text)
		{
			bool bPrevWholeWord = false;
			bool bPrevPrefix = false;
			string word; 
			char[] ch = text.ToCharArray();
			int i = 0; 
			int j;
			int start = 0;
			while (true) 
			{
				while (i < ch.Length && ch[i] == ' ')
					i++;
				if (i >= ch.Length)
					break;
				bool setWhiteBr = false;
				// After a prefix word the next word is joined unless it starts with punctuation,
				// where '&' does not count as punctuation.
				if (bPrevPrefix && (!(char.IsPunctuation(ch[i]) && ch[i] != '&'))) 
				{
					setWhiteBr = true;
				}

				while (i < ch.Length && !char.IsLetter(ch[i]))
					i++;
				j = i;
				for (; j < ch.Length && char.IsLetter(ch[j]); j++) 
				{
				}
				bool bWholeWord = false;
				bool bPrerixWord = false;
				if (i < ch.Length) 
				{
					// Only a letter run that starts a word or follows whitespace or punctuation is
					// tested, so "x-and" style runs after other letters are never matched.
					if (i == 0 || char.IsWhiteSpace(ch[i - 1]) || char.IsPunctuation(ch[i - 1]))
					{
						char c = ch[i];
						if (!bPrevWholeWord && !bPrevPrefix) 
						{
							c = char.ToLower(c);
						}
						word = c + text.Substring(i + 1, j - i - 1);
						if (j >= ch.Length || char.IsWhiteSpace(ch[j]) || char.IsPunctuation(ch[j])) 
						{
							foreach (string s in joinedWords)
								if (s == word) 
								{
									bWholeWord = true;
									if (bPrevWholeWord && (i == 0 || ch[i - 1] == ' '))
									{
										setWhiteBr = true;
										break;
									}
									break;
								}
						}
						// Prefix words must be followed directly by a space or the end of text;
						// punctuation after them prevents a match.
						if (!bWholeWord && (j >= ch.Length || ch[j] == ' ')) 
						{
							foreach (string s in prefixWords)
								if (s == word) 
								{
									bPrerixWord = true;
									break;
								}
						}
					}
				}

				if (setWhiteBr) 
				{
					// start is the index just after the previous word, so this converts exactly
					// the gap of spaces between the two words.
					for (int k = start; k < i && ch[k] == ' '; k++)
						ch[k] = bridgeWhitespace;
				}

				// Flags carry over only when the word is followed directly by a space, so "and,"
				// or "and\nthe" break the chain.
				if (j < ch.Length && ch[j] == ' ') 
				{
					bPrevWholeWord = bWholeWord;
					bPrevPrefix = bPrerixWord;
				}
				else 
				{
					bPrevWholeWord = false;
					bPrevPrefix = false;
				}
				// Skips the rest of the word, including any trailing punctuation, up to the next
				// space.
				while (j < text.Length && text[j] != ' ')
					j++;
				start = j;
				i = j;
			}
			string s1 = new string(ch);
			s1 = ParseBefContr_Capitalization(s1);
			return s1;
		}

		/// <summary>
		/// Indexed by ASCII code minus 0x20, covering the 64 codes from space to '_'.
		/// </summary>
		static char[] ASCIIbrlToUnicodeBrl_BRF = new char[64]
		{
				//							<--  whitespace
				' ', '⠮', '⠐', '⠼', '⠫', '⠩', '⠯', '⠄',

				'⠷', '⠾', '⠡', '⠬', '⠠', '⠤', '⠨', '⠌',
				'⠴', '⠂', '⠆', '⠒', '⠲', '⠢', '⠖', '⠶',
				'⠦', '⠔', '⠱', '⠰', '⠣', '⠿', '⠜', '⠹',

				'⠈', '⠁', '⠃', '⠉', '⠙', '⠑', '⠋', '⠛',
				'⠓', '⠊', '⠚', '⠅', '⠇', '⠍', '⠝', '⠕', 
				'⠏', '⠟', '⠗', '⠎', '⠞', '⠥', '⠧', '⠺', 
				'⠭', '⠽', '⠵', '⠪', '⠳', '⠻', '⠘', '⠸'
		};
		/// <summary>
		/// Lowercase codes '`' to 0x7F are folded onto '@' to '_' before lookup, so 'a' (0x61)
		/// becomes 0x41 and reads entry 33. Characters still outside space to '_' after folding,
		/// such as digits above... none, but letters beyond 0x7F, pass through unchanged.
		/// </summary>
		private static string AsciiBrailleToUnicode_BRF(string AbString, BrailleCultureID bid) 
		{
			char[] chOut = new char[AbString.Length];
			for (int i = 0; i < AbString.Length; i++)
			{
				int ch = AbString[i];
				//перевод из нижнего регистра в верхний
				if (('`' <= ch) && (ch <= '\x7F')) 
				{
					ch = ch & ~0x20; //и= 1101 1111
				}
				if (' ' <= ch && ch <= '_') 
				{
					ch = ASCIIbrlToUnicodeBrl_BRF[ch - ' '];
				}
				chOut[i] = (char)ch;
			}
			string res = new string(chOut);
			return res;
		}

		static char[] UnicodeBrlToASCIIbrl_BRF; 
		/// <summary>
		/// Builds the inverse of ASCIIbrlToUnicodeBrl_BRF, indexed by Unicode cell minus U+2800,
		/// with the space entry going to index 0. Codes '@' to '^' are stored in lowercase: entry
		/// 33 yields 'A' (65), which becomes 'a' and is stored at the slot of that entry's cell.
		/// </summary>
		private static void createUnicodeToAsciiBrailleTable() 
		{
			UnicodeBrlToASCIIbrl_BRF = new char[64];
			for (int i = 0; i < 64; i++) 
			{
				int ch = ASCIIbrlToUnicodeBrl_BRF[i];
				int ch1 = i + 32;
				if (ch1 >= '@' && ch1 < '_')
					ch1 = ch1 | 0x20;
				int index;
				if (ch == 32)
					index = 0;
				else
					index = ch - 0x2800;
				UnicodeBrlToASCIIbrl_BRF[index] = (char)ch1;
			}
		}
		private static string UnicodeBrailleToAscii_BRF(string unicodeString, BrailleCultureID bid, bool upperCase, bool uppercaseExt)
		{
			// The inverse table is built on first use and shared by all later calls.
			if (UnicodeBrlToASCIIbrl_BRF == null)
			{
				createUnicodeToAsciiBrailleTable();
			}

			char[] chOut = new char[unicodeString.Length];
			for (int i = 0; i < unicodeString.Length; i++)
			{
				int ch = unicodeString[i];
				if (0x2800 <= ch && ch <= 0x28ff)
				{
					// Clearing bits 0x40 and 0x80 drops dots 7 and 8, so every cell maps into the
					// 64-entry 6-dot table; U+2841 is looked up as U+2801.
					if (ch >= 0x2840)
					{
						ch &= ~0xc0;
					}
					ch = UnicodeBrlToASCIIbrl_BRF[ch - 0x2800];
				}
				char c1 = (char)ch;
				if (upperCase && char.IsLower(c1))
				{
					c1 = char.ToUpper(c1);
				}
				// Shifts the table's characters above 'z' down by 0x20, so '{' (0x7B) becomes '['
				// (0x5B); this applies to any character above 'z', braille or not.
				if (uppercaseExt && c1 > 'z')
				{
					c1 = (char)(ch & ~0x20);
				}
				chOut[i] = c1;
			}
			string res = new string(chOut);
			return res;
		}

		char getNumberSign(BrailleCultureID ID) 
		{
			// Only English has a number sign here; 0 means none, and callers test for it.
			if (ID.TwoLetterISOLanguageName != "en")
				return (char)0;
			return '\u283c';
		}

		char getCapitalSign(BrailleCultureID ID) 
		{
			if (ID.TwoLetterISOLanguageName != "en")
				return (char)0;
			return '⠠';
		}

		/// <summary>
		/// Character sets used by IsSuitableForPrintToBraille to reject text the translators do not
		/// handle.
		/// </summary>
		string cantTranslate = "#+<=>@\\^_";
		string endWord = "!%),.:;?]\"’”";
		string allowedInNumber = ",.:;";
		string begWord = "[(\"¡¿‘“";
		string spanishCharacers = "ÁáÉéÍíÓÚúÑñÜü¡¿";
		string extendedCharacters = "¢£‘’“”";

		/// <summary>
		/// Returns false on the first character that breaks a rule. Characters above 'z' must be in
		/// extendedCharacters, or in spanishCharacers for "es". Lower ones must not be in
		/// cantTranslate. A word-ending mark must be followed by whitespace, another ending mark or
		/// the end. The exception is a number separator before a digit, so "3,5" passes but "a,b"
		/// fails. A word-opening mark must start the string or follow whitespace.
		/// </summary>
		private bool IsSuitableForPrintToBraille(string str, BrailleCultureID brailleCulture, enBraillePurposes purpose)
		{
			char ch, ch1;
			// The purpose forAnything accepts any string.
			if (purpose == enBraillePurposes.forAnything)
				return true;
			char last = (char)0;
			for (int i = 0; i < str.Length; i++) 
			{
				last = str[i];
				// Bridge whitespace is read as a space only for the current character; the
				// neighbour checks use the raw characters.
				if (last == bridgeWhitespace)
					last = ' ';
				if (i < str.Length - 1)
					ch1 = str[i + 1];
				else
					ch1 = (char)0;
				if (last > 'z') 
				{
					if (extendedCharacters.IndexOf(last) == -1) 
					{
						if (brailleCulture.TwoLetterISOLanguageName == "es") 
						{
							if (spanishCharacers.IndexOf(last) == -1)
								return false;
						}
						else
							return false;
					}
				}
				else 
				{
					if (cantTranslate.IndexOf(last) != -1) 
					{
						return false;
					}
				}
				if (endWord.IndexOf(last) != -1 &&
					ch1 != 0 && !(char.IsWhiteSpace(ch1)) && 
					endWord.IndexOf(ch1) == -1) 
				{
					if (allowedInNumber.IndexOf(last) == -1 || !char.IsDigit(str[i + 1]))
						return false;
				}
				if (begWord.IndexOf(last) != -1 && i > 0 &&
					(!char.IsWhiteSpace(str[i - 1])))
					return false;
			}
			return true;
		}

		static char[] spaceTab = new char[] {' ', '\t'};
		static char[] eolDelimiters = new char[] {'\n', '\r', '\f'};
		string sentenceDelimiters = "⠲⠦⠖\n\r\f";
		static char[] capitalSign = {'⠠'};

		/// <summary>
		/// Returns 1 when the word, after trailing spaces and tabs are trimmed, ends in a sentence
		/// delimiter. Returns 0 when the word is empty, consists only of line or page breaks, or is
		/// just U+2826 once capital signs are trimmed from both ends.
		/// </summary>
		private int G2IsEndSentence(string word) 
		{
			string temp = word.TrimEnd(spaceTab);
			if (temp == "")
				return 0;
			if (sentenceDelimiters.IndexOf(temp[temp.Length - 1]) == -1)
				return 0;
			if (temp.TrimEnd(eolDelimiters) == "")
				return 0;

			temp = temp.Trim(capitalSign);
			if (temp == "\u2826")
				return 0;
			return 1;
		}
		private int G1IsEndSentence(string word) 
		{
			string temp = word.TrimEnd(spaceTab);
			if (temp == "")
				return 0;
			if (sentenceDelimiters.IndexOf(temp[temp.Length - 1]) == -1)
				return 0;
			if (temp.TrimEnd(eolDelimiters) == "")
				return 0;
			return 1;
		}

		const string allowedAtStartOfNumber = "\u2801\u2803\u2809\u2819\u2811\u280b\u281b\u2813\u280a\u281a\u2828";
		const string NumberCodes = "\u2801\u2803\u2809\u2819\u2811\u280b\u281b\u2813\u280a\u281a\u2828";
		const string AllowedInNumber = "\u2801\u2803\u2809\u2819\u2811\u280b\u281b\u2813\u280a\u281a\u2828\u2802\u2824\u2812\u280c\u2838";
		const string AllowedBeforeaNumber = "\u2820\u2836\u2828\u2808\u283c\u2804\u2824";
		const string PriorToAnumberSign = "\u2824\u2836\u2832\u2807\u2816\u2838";

		private bool CorrectNumericString(BrailleString BrlStr) 
		{
			char ch = getNumberSign(BrlStr.BrlCuID);
			// The number sign is added only in braille context, and only when the first cell
			// is in the allowed start set. A false return leaves the content unchanged.
			if (BrlStr.BrlCuID.Context() == enContext.braille && ch != 0) 
			{
				// Reads content[0], so the content must not be empty in braille context.
				if (allowedAtStartOfNumber.IndexOf(BrlStr.content[0]) == -1)
					return false;
				BrlStr.content = ch + BrlStr.content;
				return true;
			}
			return false;
		}

		private bool CorrectAutocapitalString(BrailleString BrlStr, enCapitalizationOption capOption)
		{
			// Only English yields a capital sign, so other languages fall through to the false
			// return.
			char ch = getCapitalSign(BrlStr.BrlCuID);
			if (BrlStr.BrlCuID.Context() == enContext.braille
				&& ch != 0) 
			{
				// Content that already starts with the capital sign is left alone. With
				// All, two signs end up in front; with Initial, one. Any other
				// option adds nothing. The method always returns false.
				if (BrlStr.content[0] != ch) 
				{
					if (capOption == enCapitalizationOption.Initial || capOption == enCapitalizationOption.All) 
					{
						if (capOption == enCapitalizationOption.All)
							BrlStr.content = ch + BrlStr.content; // word sign
						//1 letter sign
						BrlStr.content = ch + BrlStr.content;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Liblouis translator data parsed from Liblouis.xml
		/// </summary>
		class TrData 
		{
			public string TranslatorName;
			public string TableContract;
			public string TableDecontract;
			public string Table_U2B;
			/// <summary>
			/// Both are overwritten in init from whether the matching table attribute is empty.
			/// </summary>
			public bool canContract = true;
			public bool canDeontract = true;
			public int LCID;
			public int Dots;
			public int Grade;
			public int FormType_contract;
			public int FormType_decontract;
			public int Mode_contract;
			public int Mode_decontract;
			public string Table_B2U;
			/// <summary>
			/// Resolved in init; BrailleTable_B2U stays null when Table_B2U is empty, which makes
			/// back translation pass text to Liblouis unconverted.
			/// </summary>
			BrailleTableObject BrailleTable_U2B;
			BrailleTableObject BrailleTable_B2U;
			/// <summary>
			/// Shared by every Translators instance and filled once by init.
			/// </summary>
			public static List<TrData> List;

			public string Contract(string PrintText, bool outputBrailleUnicode) 
			{
				PrintText = removeBridgeWhitespaces(PrintText);
				// Output capacity is three cells per character with a floor of 40: 10 characters
				// give 40, 20 give 60.
				int len = Math.Max(PrintText.Length * 3, 40);
				StringBuilder outputText = new StringBuilder(len);
				int rta = CoreTranslateStringWithParams(TableContract, PrintText, outputText, len, FormType_contract, Mode_contract);
				// On failure the input comes back with bridge whitespace already replaced.
				if (rta == 0)
					return PrintText;
				if (outputBrailleUnicode)
					return AsciiBrailleToUnicode(outputText.ToString(), null);
				return outputText.ToString();
			}

			public string Decontract(string text)
			{
				// Back translation allows ten characters per cell, again with a floor of 40.
				int len = Math.Max(text.Length * 10, 40);
				StringBuilder outputText = new StringBuilder(len);
				if (BrailleTable_B2U != null) 
				{
					text = BrailleTable_B2U.UnicodeBrailleToAscii(text);
				}
				int rta = CoreBackTranslateStringWithParams(TableDecontract, text, outputText, len, FormType_decontract, Mode_decontract);
				// On failure the text returned is the already converted ASCII braille, not the
				// caller's original string.
				if (rta == 0)
					return text;
				return outputText.ToString();
			}

			public string ParseBeforeContraction(string text)
			{
				if (LCID == 1033 && Grade == 1)
					return ParseBeforeContractG1(text);
				if (LCID == 1033 && Grade == 2)
					return ParseBeforeContract(text);
				return text;
			}

			public BrailleString Contract_bo(string PrintText, BrailleCultureID ID) 
			{
				PrintText = removeBridgeWhitespaces(PrintText);
				int len = Math.Max(PrintText.Length * 3, 40);
				StringBuilder outputText = new StringBuilder(len);
				int rta = CoreTranslateStringWithParams(TableContract, 
					PrintText, outputText, len, FormType_contract, Mode_contract);
				if (rta == 0) 
				{
					// A failed translation returns the print text, tagged with the print version
					// of the culture rather than the braille one.
					return new BrailleString(PrintText, ID.PrintVersion());
				}
				string s = AsciiBrailleToUnicode(outputText.ToString(), ID);
				return new BrailleString(s, ID);
			}

			public BrailleString Decontract_bo(string BrailleText, BrailleCultureID ID) 
			{
				int len = Math.Max(BrailleText.Length * 10, 40);
				StringBuilder outputText = new StringBuilder(len);
				if (BrailleTable_B2U != null) 
				{
					BrailleText = BrailleTable_B2U.UnicodeBrailleToAscii(BrailleText);
				}
				int rta = CoreBackTranslateStringWithParams(
					TableDecontract, BrailleText, outputText, len, FormType_decontract, Mode_decontract);
				// Tagging is the reverse of Contract_bo: failure keeps the braille culture,
				// success carries the print version.
				if (rta == 0)
					return new BrailleString(BrailleText, ID);
				return new BrailleString(outputText.ToString(), ID.PrintVersion());
			}

			public BrailleString ContractWithIndexes(string PrintText, 
				BrailleCultureID ID, byte[] typeform, 
				ref int[] outputPos, ref int[] inputPos, ref int cursorPos, int mode) 
			{
				PrintText = removeBridgeWhitespaces(PrintText);
				BrailleString outStr = null;
				int PrintTextLength = PrintText.Length;
				int len = PrintTextLength * 3;
				if (len < 40)
					len = 40;
				StringBuilder strOut = new StringBuilder(len);
				bool performForUnicodeBraille = false;
				int[] inputPosBack = new int[len];
				// One slot per print character plus a final slot, which is set after translation
				// to the braille length.
				outputPos = new int[PrintTextLength + 1];
				int ret = CoreForwardTranslate(
					TableContract,	PrintText, strOut, len, typeform, 
					outputPos, inputPosBack, ref cursorPos, Mode_contract);

				if (ret != 0) 
				{
					string unicodestr = AsciiBrailleToUnicode(strOut.ToString(), null);
					outStr = new BrailleString(unicodestr, ID);
					int allChar = outStr.content.Length;
					inputPos = new int[allChar + 1];
					inputPos = inputPosBack;
					// inputPos is the native buffer of len entries, with the slot after the last
					// braille cell set to the print length.
					inputPos[allChar] = PrintText.Length;
					outputPos[PrintTextLength] = allChar;
					bool some = false;
					// After the first positive entry, each zero takes the value of the next entry;
					// the final slot is never changed and leading zeros stay 0. For outputPos
					// [0,2,0,0,6] this gives [0,2,0,6,6], since index 2 copies the not yet filled
					// 0 at index 3.
					for (int n = 0; n < outputPos.Length - 1; n++) 
					{
						if (outputPos[n] > 0) 
						{
							some = true;
						}
						else 
						{
							if (some && outputPos[n] == 0)
								outputPos[n] = outputPos[n + 1];
						}
					}

				}
				else 
				{
					performForUnicodeBraille = true;
				}

				if (performForUnicodeBraille) 
				{
					// Fallback keeps the print text and maps each position to itself, from 0 to
					// the text length inclusive.
					outStr = new BrailleString(PrintText, ID.PrintVersion());
					inputPos = new int[PrintTextLength + 1];
					outputPos = new int[PrintTextLength + 1];
					for (int n = 0; n <= PrintTextLength; n++) 
					{
						inputPos[n] = outputPos[n] = n;
					}
				}
				return outStr;
			}

			public BrailleString DeContractWithIndexes(
				string BrailleText,
				BrailleCultureID ID,
				ref byte[] typeform, 
				ref int[] outputPos, 
				ref int[] inputPos, 
				ref int cursorPos, 
				int mode) 
			{
				BrailleString outStr = null;
				int BraillleTextLength = BrailleText.Length;
				bool performForAsciiBraille = false;
				int len = BraillleTextLength * 10;
				if (len < 40)
					len = 40;
				StringBuilder strOut = new StringBuilder(len);
				int[] inputPosBack = new int[len];
				outputPos = new int[BraillleTextLength + 1];
				// typeform receives len bytes filled by the native back translation.
				typeform = new byte[len];
				if(BrailleTable_B2U != null)
				{
					BrailleText = BrailleTable_B2U.UnicodeBrailleToAscii(BrailleText);
				}
				int ret = CoreBackTranslate(
					TableDecontract, BrailleText, strOut, len, typeform, 
					outputPos, inputPosBack, ref cursorPos, Mode_decontract);

				if (ret != 0) 
				{
					// Success yields print text tagged with the print version; the index arrays
					// are then fixed up exactly as in ContractWithIndexes.
					outStr = new BrailleString(strOut.ToString(), ID.PrintVersion());
					int allChar = outStr.content.Length;
					inputPos = new int[allChar + 1];
					inputPos = inputPosBack;
					inputPos[allChar] = BrailleText.Length;
					outputPos[BraillleTextLength] = allChar;
					bool some = false;
					for (int n = 0; n < outputPos.Length - 1; n++) 
					{
						if (outputPos[n] > 0) 
						{
							some = true;
						}
						else 
						{
							if (some && outputPos[n] == 0)
								outputPos[n] = outputPos[n + 1];
						}
					}
				}
				else 
				{
					performForAsciiBraille = true;
				}

				if (performForAsciiBraille) 
				{
					// Fallback returns the braille text, converted by BrailleTable_B2U when one
					// exists, with identity index maps sized from the length before conversion.
					outStr = new BrailleString(BrailleText, ID);
					inputPos = new int[BraillleTextLength + 1];
					outputPos = new int[BraillleTextLength + 1];
					for (int n = 0; n <= BraillleTextLength; n++) 
					{
						inputPos[n] = outputPos[n] = n;
					}
				}
				return outStr;
			}

			public string AsciiBrailleToUnicode(string AbString, BrailleCultureID bid) 
			{
				// "BRF" selects the built-in table; any other name uses BrailleTable_U2B, with the
				// 6-dot flag set when Dots is 6.
				if (Table_U2B == "BRF")
					return AsciiBrailleToUnicode_BRF(AbString, bid);
				return BrailleTable_U2B.AsciiBrailleToUnicode(AbString, Dots == 6);
			}
			public string UnicodeBrailleToAscii(string unicodeString, BrailleCultureID bid, bool upperCase, bool uppercaseExt)
			{
				// The upperCase flags only affect the built-in path; a named table ignores them.
				if (Table_B2U == "BRF" || BrailleTable_B2U == null)
					return UnicodeBrailleToAscii_BRF(unicodeString, bid, upperCase, uppercaseExt);

				return BrailleTable_B2U.UnicodeBrailleToAscii(unicodeString);
			}

			/// <summary>
			/// Runs once: List is created before the file is read, so a missing or malformed file
			/// leaves an empty list that later calls do not retry.
			/// </summary>
			public static void init() 
			{
				if (List == null) 
				{
					List = new List<TrData>();
					string fn = Pathes.Localize(-1) + "\\Liblouis.xml";

					XmlDocument doc = new XmlDocument();
					doc.XmlResolver = null;
					if (File.Exists(fn)) 
					{
						// The file is read as UTF-16 text.
						StreamReader sr = new StreamReader(fn, Encoding.Unicode);
						string s = sr.ReadToEnd();
						sr.Close();
						try 
						{
							doc.LoadXml(s);
						}
						catch (Exception) 
						{
							return;
						}
					}

					// A missing file leaves the document empty, so DocumentElement is null and no
					// translators are loaded.
					XmlElement root = doc.DocumentElement;
					if (root == null || root.Name != "Translators")
					{
						return;
					}
					foreach (XmlElement el in root.SelectNodes("*")) 
					{
						// Only direct Liblouis children with enabled exactly "true" are used;
						// XmlElement.GetAttribute returns "" for absent attributes, which readInt
						// turns into 0.
						if (el.Name == "Liblouis" && el.GetAttribute("enabled") == "true") 
						{
							TrData t = new TrData();
							t.TranslatorName = el.GetAttribute("Name");
							t.TableContract = el.GetAttribute("TableContract");
							t.TableDecontract = el.GetAttribute("TableDecontract");
							t.LCID = readInt(el.GetAttribute("LCID"));
							t.Grade = readInt(el.GetAttribute("Grade"));
							t.Dots = readInt(el.GetAttribute("Dots"));
							t.Table_U2B= el.GetAttribute("Table_U2B");
							t.Table_B2U = el.GetAttribute("Table_B2U");
							t.FormType_contract = readInt(el.GetAttribute("FormType_contract"));
							t.FormType_decontract = readInt(el.GetAttribute("FormType_decontract"));
							t.Mode_contract = readInt(el.GetAttribute("Mode_contract"));
							t.Mode_decontract = readInt(el.GetAttribute("Mode_decontract"));
							t.canContract = t.TableContract != "";
							t.canDeontract = t.TableDecontract != "";
							// Any Dots value other than 8, including a missing one, becomes 6.
							if (t.Dots != 8)
								t.Dots = 6;
							if (t.Table_U2B == "")
								t.Table_U2B = "BRF";
							// A named table is reused when FindByName finds it; otherwise a new
							// BrailleTableObject is built from the name.
							t.BrailleTable_U2B = BrailleTableObject.FindByName(t.Table_U2B);
							if (t.BrailleTable_U2B == null)
								t.BrailleTable_U2B = new BrailleTableObject(t.Table_U2B);

							if(t.Table_B2U == "")
							{
								t.BrailleTable_B2U = null;
							}
							else
							{
								t.BrailleTable_B2U = BrailleTableObject.FindByName(t.Table_B2U);
								if(t.BrailleTable_B2U == null)
									t.BrailleTable_B2U = new BrailleTableObject(t.Table_B2U);
							}
							TrData.List.Add(t);
						}
					}
				}
			}

			private static bool readBool(string s) 
			{
				s = s.ToLower();
				if (s == "true")
					return true;
				if (s == "1")
					return true;
				return false;
			}

			/// <summary>
			/// Parses leading decimal digits and stops at the first other character: "12ab" gives
			/// 12, while "" and "-5" give 0.
			/// </summary>
			private static int readInt(string s) 
			{
				string NumList = "0123456789";
				int n;
				int ret = 0;
				for (int i = 0; i < s.Length; i++) 
				{
					n = NumList.IndexOf(s[i]);
					if (n < 0)
						break;
					ret = 10 * ret + n;
				}
				return ret;
			}
		}
	}
}
