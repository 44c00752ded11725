/*
 * Provides English contracted, English uncontracted and Spanish braille translators to the Pronto
 * braille coding framework by pairing a native translation library with the program's own rules.
 * GetTranslators builds each translator once, after a short probe translation succeeds, and
 * registers delegates to the methods here; init does the same for the older GradeTwo interface.
 * Every native call gets its language and braille-type arguments from brailleCultureToParameters.
 * If a culture cannot be mapped, or a native call returns 0, the text passes through unchanged.
 * The other methods spell single cells from tables that loadSpellingTables fills, convert between
 * ASCII braille and Unicode braille cells, check whether print text can be translated, detect
 * sentence ends, and add number or capital signs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using System.Globalization;

using Pronto;
using Pronto.BrailleCoding;
using static Pronto.BrailleCoding.BrailleServices;

namespace ProntoGrade2_ENG
{

	/// <summary>
	/// required for older parts of the program
	/// </summary>
	internal class Translators
	{
		
		// Used by GradeTwo Braille
		string[] joinedWords = { "a", "and", "for", "of", "the", "with" };
		/// <summary>
		/// Words that ParseBeforeContract matches: two joinedWords in a row, or a prefix word
		/// followed by another word, have the spaces between them turned into no-break spaces. A
		/// joined word may be followed by whitespace or punctuation; a prefix word must be followed
		/// by a space or the end of the text.
		/// </summary>
		string[] prefixWords = { "to", "by", "into" };

		/// <summary>
		/// Unicode braille cell for each ASCII braille code from 0x20 to 0x5F, indexed by code
		/// minus 0x20, so it has 64 entries. AsciiBrailleToUnicode reads it directly, and
		/// createUnicodeToAsciiBrailleTable inverts it.
		/// </summary>
		char[] ASCIIbrlToUnicodeBrl = {' ', '⠮', '⠐', '⠼', '⠫', '⠩', '⠯', '⠄', 
										  '⠷', '⠾', '⠡', '⠬', '⠠', '⠤', '⠨', '⠌', 
										  '⠴', '⠂', '⠆', '⠒', '⠲', '⠢', '⠖', '⠶', 
										  '⠦', '⠔', '⠱', '⠰', '⠣', '⠿', '⠜', '⠹', 
										  '⠈', '⠁', '⠃', '⠉', '⠙', '⠑', '⠋', '⠛', 
										  '⠓', '⠊', '⠚', '⠅', '⠇', '⠍', '⠝', '⠕', 
										  '⠏', '⠟', '⠗', '⠎', '⠞', '⠥', '⠧', '⠺', 
										  '⠭', '⠽', '⠵', '⠪', '⠳', '⠻', '⠘', '⠸'
		};

		/// <summary>
		/// Print characters that make IsSuitableForPrintToBraille reject the string for any purpose
		/// other than reading.
		/// </summary>
		string cantTranslate = "#+<=>@\\^_";
		/// <summary>
		/// Characters that must end a word: each must be followed by the end of the string,
		/// whitespace or another of these. The exception is the number punctuation in
		/// allowedInNumber followed by a digit, so "3.5" passes but "a.b" fails.
		/// </summary>
		string endWord = "!%),.:;?]\"’”";
		string allowedInNumber = ",.:;";
		/// <summary>
		/// Characters that must start a word: each must be first in the string or follow
		/// whitespace.
		/// </summary>
		string begWord =  "[(\"¡¿‘“";
		/// <summary>
		/// Characters above 'z' that are accepted only when the culture's two-letter language is
		/// "es"; extendedCharacters below are accepted for every culture.
		/// </summary>
		string spanishCharacters = "ÁáÉéÍíÓÚúÑñÜü¡¿";
		string extendedCharacters = "¢£‘’“”";

		/// <summary>
		/// Final cells or control characters that can close a sentence for both sentence-end
		/// checks; a word ending in anything else is never a sentence end.
		/// </summary>
		string sentenceDelimiters ="⠲⠦⠖\n\r\f";
		/// <summary>
		/// Trim sets for the sentence-end checks: spaces and tabs come off the end first, then
		/// line-end characters to see whether anything else is left, and grade 2 also trims capital
		/// signs from both ends.
		/// </summary>
		char[] eolDelimiters = { '\n', '\r', '\f' };
		char[] spaceTab = {' ', '\t'};
		char[] capitalSign = { '⠠' };

		#region + DLL Functions and constants
		/// <summary>
		/// Native entry points. Each takes the packed language value and braille type from
		/// brailleCultureToParameters, with outlen set to the StringBuilder capacity. Contract,
		/// DeContract and both WithIndexes methods treat a return of 0 as failure.
		/// </summary>
		[DllImport("liblouis.DLL", CharSet = CharSet.Unicode)]
		static extern int translateString(Int32 language, Int32 brailleType, [In] string inbuf, [Out] StringBuilder outbuf, Int32 outlen);
		[DllImport("liblouis.DLL", CharSet = CharSet.Unicode)]
		static extern int backTranslateString(Int32 language, Int32 brailleType, [In] string inbuf, [Out] StringBuilder outbuf, Int32 outlen);
		[DllImport("liblouis.DLL", CharSet = CharSet.Unicode)]
		static extern int forwardTranslate(Int32 language, Int32 brailleType, [In] string inbuf, [Out] StringBuilder outbuf, Int32 outlen, [In] byte[] typeform, [Out] Int32[] outputPos, [Out] Int32[] inputPos, ref Int32 cursorPos, Int32 mode);
		[DllImport("liblouis.DLL", CharSet = CharSet.Unicode)]
		static extern int backTranslate(Int32 language, Int32 brailleType,[In] string inbuf, [Out] StringBuilder outbuf, Int32 outlen, [Out] byte[] typeform, [Out] Int32[] outputPos, [Out] Int32[] inputPos, ref Int32 cursorPos, Int32 mode);

		/// <summary>
		/// Cells that spellBraille accepts at the cursor before it searches backward for a number
		/// sign.
		/// </summary>
		private const string allowedAtStartOfNumber = "⠁⠃⠉⠙⠑⠋⠛⠓⠊⠚⠨";
		/// <summary>
		/// Cells that CorrectNumericString requires as the first cell before it prepends a number
		/// sign.
		/// </summary>
		private const string NumberCodes = "⠁⠃⠉⠙⠑⠋⠛⠓⠊⠚⠨";
		/// <summary>
		/// Cells that may lie between the number sign and the cursor; spellBraille's backward
		/// search stops at the first cell outside this set.
		/// </summary>
		private const string AllowedInNumber = "⠁⠃⠉⠙⠑⠋⠛⠓⠊⠚⠨⠂⠤⠒⠌⠸";
		/// <summary>
		/// For the cell to count as part of a number, every cell from the number sign back to the
		/// start of the word must be in this set.
		/// </summary>
		private const string AllowedBeforeaNumber = "⠠⠶⠨⠈⠼⠄⠤";
		/// <summary>
		/// A number sign directly preceded by one of these cells marks a number without the walk
		/// back to the word start.
		/// </summary>
		private const string PriorToAnumberSign = "⠤⠶⠲⠇⠖⠸";

		#endregion

		#region + Standardizing function calls
		/// <summary>
		/// Built on the first init call and returned unchanged afterwards.
		/// </summary>
		ArrayList MyTranslators;
		/// <summary>
		/// Registers two GradeTwo entries with ASCII-braille contraction. Grade 2 gets
		/// ParseBeforeContract's no-break joining, while grade 1 gets ParseBeforeContractG1, which
		/// leaves text as it is.
		/// </summary>
		public ArrayList init()
		{
			if (MyTranslators == null)
			{
				MyTranslators = new ArrayList();
				MyTranslators.Add(new GradeTwo("USA English contracted braille", true, true, true, new GradeTwo.fnContract(oldContractUSg2), new GradeTwo.fnDecontract(DecontractUSg2), new GradeTwo.fnParseBeforeContract(ParseBeforeContract)));
				MyTranslators.Add(new GradeTwo("USA English uncontracted braille", true, true, true, new GradeTwo.fnContract(oldContractUSg1), new GradeTwo.fnDecontract(DecontractUSg1), new GradeTwo.fnParseBeforeContract(ParseBeforeContractG1)));
			}
			return MyTranslators;
		}

		/// <summary>
		/// Built on the first GetTranslators call; later calls return the same list.
		/// </summary>
		List<BrailleCodeObject> MyBrlTranslators;
		/// <summary>
		/// Each translator is added only when its probe translation gives the expected braille. The
		/// empty catch blocks swallow any exception, for example from a native library that fails
		/// to load, so the list can end up with fewer entries or none.
		/// </summary>
		public List<BrailleCodeObject> GetTranslators()
		{
			if (MyBrlTranslators == null)
			{ 
				MyBrlTranslators = new List<BrailleCodeObject>();
				//  Add in English contracted braille. Test that this dll runs. 
				try
				{
					BrailleCultureID ID1033c2 = new BrailleCultureID("en-US", enBrailleCodes.grade2, "");
					// The grade 2 probe contracts "The" and needs this exact two-cell result; any
					// other result leaves grade 2 out.
					if (Contract("The", ID1033c2) == "⠠⠮")
					{
						MyBrlTranslators.Add(BrailleCodeObject.Create
							(@"<TranslatorName Language=""1033"">USA English contracted braille</TranslatorName>" +
							  @"<BrailleCodeName Language=""1033"">USA English contracted braille</BrailleCodeName>" +
							  @"<FriendlyName Language=""1033"">Contracted braille</FriendlyName>" +
							  @"<CultureName Language=""1033"">English (USA)</CultureName>" +
							  @"<Width>6-dot</Width>" +
							  @"<ComputerBraillePrefix>&#x2838;&#x282C;</ComputerBraillePrefix>" +
							  @"<ComputerBraillePostfix>&#x2838;&#x2831;</ComputerBraillePostfix>" +
							  @"<WriteDef>en-US</WriteDef>" +
							  @"<ReadDef>en-US</ReadDef>" +
							  @"<Favourite><Machine>en-US</Machine><Name Language=""1033"">Contracted Braille</Name></Favourite>",
							  ID1033c2,
							  new BrailleCodeObject.fnContract(Contract),
							  new BrailleCodeObject.fnDecontract(DeContract),
							  new BrailleCodeObject.fnContractWithIndexes(ContractWithIndexes),
							  new BrailleCodeObject.fnDecontractWithIndexes(DeContractWithIndexes),
							  new BrailleCodeObject.fnSpellBraille(spellBraille),
							  new BrailleCodeObject.fnAsciiBrailleToUnicodeBraille(AsciiBrailleToUnicode),
							  new BrailleCodeObject.fnUnicodeBrailleToAsciiBraille(UnicodeBrailleToAscii),
							  new BrailleCodeObject.fnCanContractString(IsSuitableForPrintToBraille),
							  new BrailleCodeObject.fnIsSentenceEnd(G2IsEndSentence),
							  new BrailleCodeObject.fnParseBeforeContract(ParseBeforeContract),
							  new BrailleCodeObject.fnCorrectNumericString(CorrectNumericString),
							  new BrailleCodeObject.fnCorrectAutocapitalString(CorrectAutocapitalString)));

					}
				}
				catch { }

				try
				{
					// Add in grade1
					BrailleCultureID ID1033c1 = new BrailleCultureID("en-US", enBrailleCodes.grade1, "");
					// The grade 1 probe translates the digit "1". This translator gets no
					// ParseBeforeContract delegate (the null argument) and uses the grade 1
					// sentence-end rule.
					if (Contract("1", ID1033c1) == "⠼⠁")
					{
						MyBrlTranslators.Add(BrailleCodeObject.Create
							(@"<TranslatorName>USA English uncontracted braille</TranslatorName>" +
							 @"<BrailleCodeName Language=""1033"">USA English uncontracted braille</BrailleCodeName>" +
							 @"<FriendlyName Language=""1033"">Uncontracted braille</FriendlyName>" +
							 @"<CultureName Language=""1033"">English (USA)</CultureName>" +
							 @"<ComputerBraillePrefix>&#x2838;&#x282C;</ComputerBraillePrefix>" +
							 @"<ComputerBraillePostfix>&#x2838;&#x2831;</ComputerBraillePostfix>" +
							 @"<Width>6-dot</Width>" +
							 @"<Favourite><Machine>en-US</Machine><Name Language=""1033"">Uncontracted Braille</Name></Favourite>",
							ID1033c1,
							new BrailleCodeObject.fnContract(Contract),
							new BrailleCodeObject.fnDecontract(DeContract),
							new BrailleCodeObject.fnContractWithIndexes(ContractWithIndexes),
							new BrailleCodeObject.fnDecontractWithIndexes(DeContractWithIndexes),
							new BrailleCodeObject.fnSpellBraille(spellBraille),
							new BrailleCodeObject.fnAsciiBrailleToUnicodeBraille(AsciiBrailleToUnicode),
							new BrailleCodeObject.fnUnicodeBrailleToAsciiBraille(UnicodeBrailleToAscii),
							new BrailleCodeObject.fnCanContractString(IsSuitableForPrintToBraille),
							new BrailleCodeObject.fnIsSentenceEnd(G1IsEndSentence),
							null,
							new BrailleCodeObject.fnCorrectNumericString(CorrectNumericString), new BrailleCodeObject.fnCorrectAutocapitalString(CorrectAutocapitalString)));
					}
				}
				catch { }

				try
				{
					// Add in Spanish 
					BrailleCultureID ID34c1 = new BrailleCultureID("es", enBrailleCodes.grade1, "en-US");
					// Spanish is built from "es" with "en-US" as the third argument and is probed
					// the same way as grade 1. spellBraille compares the secondary language's name
					// against "en-US" to choose the Spanish spelling tables.
					if (Contract("1", ID34c1) == "⠼⠁")
					{
						MyBrlTranslators.Add(BrailleCodeObject.Create(
							@"<TranslatorName>USA Spanish braille</TranslatorName>" +
							  @"<BrailleCodeName Language=""1033"">USA Spanish braille</BrailleCodeName>" +
							  @"<FriendlyName Language=""1033"">Spanish braille</FriendlyName>" +
							  @"<CultureName Language=""1033"">Spanish (USA)</CultureName>" +
							 @"<ComputerBraillePrefix>&#x2838;&#x282C;</ComputerBraillePrefix>" +
							 @"<ComputerBraillePostfix>&#x2838;&#x2831;</ComputerBraillePostfix>" +
							  @"<Width>6-dot</Width>" +
							  @"<WriteDef>en-US</WriteDef>" +
							  @"<ReadDef>en-US</ReadDef>",
							ID34c1,
							new BrailleCodeObject.fnContract(Contract),
							new BrailleCodeObject.fnDecontract(DeContract),
							new BrailleCodeObject.fnContractWithIndexes(ContractWithIndexes),
							new BrailleCodeObject.fnDecontractWithIndexes(DeContractWithIndexes),
							new BrailleCodeObject.fnSpellBraille(spellBraille),
							new BrailleCodeObject.fnAsciiBrailleToUnicodeBraille(AsciiBrailleToUnicode),
							new BrailleCodeObject.fnUnicodeBrailleToAsciiBraille(UnicodeBrailleToAscii),
							new BrailleCodeObject.fnCanContractString(IsSuitableForPrintToBraille),
							new BrailleCodeObject.fnIsSentenceEnd(G1IsEndSentence),
							null,
							new BrailleCodeObject.fnCorrectNumericString(CorrectNumericString), new BrailleCodeObject.fnCorrectAutocapitalString(CorrectAutocapitalString)));
					}
				}
				catch { }
			}
			// Reload the tables in case there was a backtranslation table change
			loadSpellingTables();
			// spellBraille reads the tables loaded just above without checking them for null, so
			// GetTranslators must have run at least once before any spelling request.
			return MyBrlTranslators;
		}

		/// <summary>
		/// Forward-translates with fixed LCID 1033 grade 2 parameters into a buffer three times the
		/// input length, with a minimum of 40. A 10-character input gets 40 and a 20-character
		/// input gets 60. Unlike Contract, it has no fallback when the native call returns 0.
		/// </summary>
		string ContractUSg2(string text)
		{
			Int32 nameOutLength = text.Length;

			nameOutLength *= 3;
			if (nameOutLength < 40) nameOutLength = 40;

			int language = 0, brailleType = 0;
			brailleCultureToParameters(new BrailleCultureID(1033, enBrailleCodes.grade2), ref language, ref brailleType);
			StringBuilder nameOutBuf = new StringBuilder(nameOutLength);
			translateString(language, brailleType, text, nameOutBuf, nameOutLength);
			return nameOutBuf.ToString();
		}

		/// <summary>
		/// Grade 2 output converted to ASCII braille without upper-casing, for the GradeTwo entry
		/// built in init.
		/// </summary>
		string oldContractUSg2(string text)
		{
			string uni = ContractUSg2(text);
			return UnicodeBrailleToAscii(uni, new BrailleCultureID(1033, enBrailleCodes.grade2), false, false);
		}

		/// <summary>
		/// Back-translation allows ten print characters per input cell, with a minimum of 40,
		/// leaving room for a contracted cell that expands to several letters.
		/// </summary>
		string DecontractUSg2(string text)
		{
			int nameInLength = text.Length;
			int nameOutLength = nameInLength * 10;
			if (nameOutLength < 40) nameOutLength = 40;
			StringBuilder nameOutBuf = new StringBuilder(nameOutLength);
			int language = 0, brailleType = 0;
			brailleCultureToParameters(new BrailleCultureID(1033, enBrailleCodes.grade2), ref language, ref brailleType);
			backTranslateString(language, brailleType, text, nameOutBuf, nameOutLength);
			return nameOutBuf.ToString();
		}

		/// <summary>
		/// Same steps as ContractUSg2, but with grade 1 parameters.
		/// </summary>
		string ContractUSg1(string text)
		{
			Int32 nameOutLength = text.Length;

			nameOutLength *= 3;
			if (nameOutLength < 40) nameOutLength = 40;

			int language = 0, brailleType = 0;
			brailleCultureToParameters(new BrailleCultureID(1033, enBrailleCodes.grade1), ref language, ref brailleType);
			StringBuilder nameOutBuf = new StringBuilder(nameOutLength);
			translateString(language, brailleType, text, nameOutBuf, nameOutLength);
			return nameOutBuf.ToString();
		}

		/// <summary>
		/// The grade 2 ID passed here is only a parameter; UnicodeBrailleToAscii never reads it.
		/// </summary>
		string oldContractUSg1(string text)
		{
			string uni = ContractUSg1(text);
			return UnicodeBrailleToAscii(uni, new BrailleCultureID(1033, enBrailleCodes.grade2), false, false);
		}

		/// <summary>
		/// Grade 1 back-translation allows only three print characters per cell, with a minimum of
		/// 40.
		/// </summary>
		string DecontractUSg1(string text)
		{
			int nameInLength = text.Length;
			int nameOutLength = nameInLength * 3;
			if (nameOutLength < 40) nameOutLength = 40;
			StringBuilder nameOutBuf = new StringBuilder(nameOutLength);
			int language = 0, brailleType = 0;
			brailleCultureToParameters(new BrailleCultureID(1033, enBrailleCodes.grade1), ref language, ref brailleType);
			backTranslateString(language, brailleType, text, nameOutBuf, nameOutLength);
			return nameOutBuf.ToString();
		}


		/// <summary>
		/// Packs the low 16 bits of the LCID with the secondary language shifted into the high 16
		/// bits. For example, LCID 1033 (0x0409) with secondary 0 gives 0x00000409. Braille type
		/// becomes 1 for grade1 and 2 for grade2. The method returns true, meaning do not call the
		/// native library, for any other code, and leaves brailleType unchanged in that case.
		/// </summary>
		bool brailleCultureToParameters(BrailleCultureID brlID, ref int language, ref int brailleType)
		{
			language = brlID.LCID & 0xFFFF | (brlID.SecondaryLanguage & 0xFFFF) << 16;
			switch (brlID.Code)
			{
				case enBrailleCodes.grade1:
					brailleType = 1;
					break;
				case enBrailleCodes.grade2:
					brailleType = 2;
					break;
				default:
					return true;

			}
			return false;
		}

		/// <summary>
		/// Buffer is three times the print length with a minimum of 40, so "The" gets 40. The
		/// result carries the braille ID on success. When the code is unmapped or the native call
		/// returns 0, it falls back to the unchanged print text tagged with ID.PrintVersion().
		/// </summary>
		Pronto.BrailleCoding.BrailleString Contract(string PrintText, Pronto.BrailleCoding.BrailleCultureID ID)
		{
			int nameOutLength = PrintText.Length;
			nameOutLength *= 3;
			if (nameOutLength < 40) nameOutLength = 40;
			System.Text.StringBuilder nameOutBuf = new StringBuilder(nameOutLength);
			int language = 0, brailleType = 0;
			bool UseUnicode = brailleCultureToParameters(ID, ref language, ref brailleType); 
			if (!UseUnicode)
			{
				int tlength = translateString(language, brailleType, PrintText, nameOutBuf, nameOutLength);
				if (tlength == 0)
				{
					UseUnicode = true;
				}
			}

			Pronto.BrailleCoding.BrailleString result;
			if (UseUnicode)
				result = new Pronto.BrailleCoding.BrailleString(PrintText, ID.PrintVersion());
			else
			    result = new Pronto.BrailleCoding.BrailleString(nameOutBuf.ToString(), ID);
			return result;
		}

		/// <summary>
		/// Reverse of Contract. Success gives print text tagged with ID.PrintVersion(); failure
		/// returns the braille text unchanged with its braille ID.
		/// </summary>
		Pronto.BrailleCoding.BrailleString DeContract(string BrailleText, Pronto.BrailleCoding.BrailleCultureID ID)
		{
			int nameInLength = BrailleText.Length;
			int nameOutLength = nameInLength*3;
			if (nameOutLength < 40) nameOutLength = 40;
			StringBuilder nameOutBuf = new StringBuilder(nameOutLength);
			int language = 0, brailleType = 0;
			bool UseUnicode = brailleCultureToParameters(ID, ref language, ref brailleType);
			if (!UseUnicode)
			{
				int tlength = backTranslateString(language, brailleType, BrailleText, nameOutBuf, nameOutLength);
				if (tlength == 0)
				{
					UseUnicode = true;
				}
			}

			Pronto.BrailleCoding.BrailleString result;
			if (UseUnicode)
				result = new Pronto.BrailleCoding.BrailleString(BrailleText, ID);
			else
				result = new Pronto.BrailleCoding.BrailleString(nameOutBuf.ToString(), ID.PrintVersion());
			return result;
		}

		/// <summary>
		/// Forward translation that also returns position maps. outputPos has one slot per print
		/// character plus an end slot and gives each character's braille position; inputPos gives
		/// each braille cell's print position. On fallback both maps are the identity.
		/// </summary>
		Pronto.BrailleCoding.BrailleString ContractWithIndexes(string PrintText, Pronto.BrailleCoding.BrailleCultureID ID, byte[] typeform, ref Int32[] outputPos, ref Int32[] inputPos, ref Int32 cursorPos, Int32 mode)
		{
			Pronto.BrailleCoding.BrailleString  brlResult = null ;
			int inputLength = PrintText.Length;
			int language = 0, brailleType = 0;
			bool UseUnicode = brailleCultureToParameters(ID, ref language, ref brailleType);
			if (!UseUnicode)
			{
				int outLength = inputLength * 3;
				if (outLength < 40) outLength = 40;
				StringBuilder brlOut = new StringBuilder(outLength);
				// Braille-to-print map sized to the output buffer; it replaces inputPos after a
				// successful call.
				Int32[] inputPos2 = new Int32[outLength];
				outputPos = new Int32[inputLength + 1];
				int tlength = forwardTranslate(language, brailleType, PrintText, brlOut, outLength, typeform, outputPos, inputPos2, ref cursorPos, mode);
				if (tlength != 0)
				{
					brlResult = new Pronto.BrailleCoding.BrailleString (brlOut.ToString(), ID);
					int outBrlLength = brlResult.content.Length;
					// The map the native call filled becomes inputPos. Its slot at the braille
					// length is set to the print length, so a position just past the last cell
					// maps to the end of the text.
					inputPos = new Int32[outBrlLength + 1];
					inputPos = inputPos2;
					inputPos[outBrlLength] = PrintText.Length;
					outputPos[inputLength] = outBrlLength;
					bool foundPos = false;

					// Each zero entry that follows the first positive one takes the value of the
					// entry after it. For example, [0,2,0,4,...] becomes [0,2,4,4,...], so a print
					// character without its own braille position points to the next one. Leading
					// zeros stay zero.
					for (int indexI = 0; indexI < outputPos.Length - 1; indexI++)
					{
						if (outputPos[indexI] > 0)
							foundPos = true;
						else
						{
							if (foundPos && outputPos[indexI] == 0)
								outputPos[indexI] = outputPos[indexI + 1];
						}
					}
				}
				else UseUnicode=true;
			}
			// Fallback: the print text is returned as is, with both maps set to i to i for i from
			// 0 to the length inclusive. For a 3-character text both maps are [0,1,2,3].
			if (UseUnicode)
			{
				brlResult = new Pronto.BrailleCoding.BrailleString(PrintText, ID.PrintVersion());
				inputPos = new Int32[inputLength + 1];
				outputPos = new Int32[inputLength + 1];
				for (int i = 0; i <= inputLength; i++)
					inputPos[i] = outputPos[i] = i;
			}
			return brlResult;
		}

		/// <summary>
		/// Back-translation counterpart of ContractWithIndexes. It also returns the typeform array
		/// that the native call fills, and uses the same map fixes and identity fallback.
		/// </summary>
		Pronto.BrailleCoding.BrailleString DeContractWithIndexes(string BrailleText, Pronto.BrailleCoding.BrailleCultureID ID, ref byte[] typeform, ref Int32[] outputPos, ref Int32[] inputPos, ref Int32 cursorPos, Int32 mode)
		{
			Pronto.BrailleCoding.BrailleString brlResult = null;
			int inputLength = BrailleText.Length;
			int language = 0, brailleType = 0;
			bool UseUnicode = brailleCultureToParameters(ID, ref language, ref brailleType);
			if (!UseUnicode)
			{
				int outLength = inputLength * 3;
				if (outLength < 40) outLength = 40;
				StringBuilder brlOut = new StringBuilder(outLength);
				Int32[] inputPos2 = new Int32[outLength];
				outputPos = new Int32[inputLength + 1];
				// A new typeform array replaces whatever the caller passed, sized to the output
				// buffer.
				typeform = new byte[outLength];
				int tlength = backTranslate(language, brailleType, BrailleText, brlOut, outLength, typeform, outputPos, inputPos2, ref cursorPos, mode);

				if (tlength != 0)
				{
					// Success yields print text, so it is tagged with the print version of the ID.
					brlResult = new Pronto.BrailleCoding.BrailleString(brlOut.ToString(), ID.PrintVersion());
					int outBrlLength = brlResult.content.Length;
					inputPos = new Int32[outBrlLength + 1];
					inputPos = inputPos2;
					inputPos[outBrlLength] = BrailleText.Length;
					outputPos[inputLength] = outBrlLength;
					bool foundPos = false;

					for (int indexI = 0; indexI < outputPos.Length - 1; indexI++)
					{
						if (outputPos[indexI] > 0)
							foundPos = true;
						else
						{
							if (foundPos && outputPos[indexI] == 0)
								outputPos[indexI] = outputPos[indexI + 1];
						}
					}
				}
				else UseUnicode = true;

			}
			if (UseUnicode)
			{
				brlResult = new Pronto.BrailleCoding.BrailleString(BrailleText, ID);
				inputPos = new Int32[inputLength + 1];
				outputPos = new Int32[inputLength + 1];
				for (int i = 0; i <= inputLength; i++)
					inputPos[i] = outputPos[i] = i;
			}
			return brlResult;
		}


		/// <summary>
		/// Grade 1 has no word joining, so text passes through unchanged.
		/// </summary>
		string ParseBeforeContractG1(string text)
		{
			return text;
		}

		string ParseBeforeContract(string text)
		{
			bool prevWordCapped = false;
			bool prevWordPrefix = false;

			char[] nameBuf = text.ToCharArray();
			int indexI = 0;

			while ((indexI < nameBuf.Length) && (nameBuf[indexI] == ' ')) indexI++;
			int wordEnd;
			int lastWordEnd = 0;
			while (indexI < nameBuf.Length)
			{
				bool newCaps = false;
				// a prefix word is joined to a following word unless punctuation follows it
				if (prevWordPrefix && !(char.IsPunctuation(nameBuf[indexI]) && (nameBuf[indexI] != '&')))
					newCaps = true;
				// seek for a word
				while ((indexI < nameBuf.Length) && !char.IsLetter(nameBuf[indexI])) indexI++;
				// wordEnd stops at the first non-letter, so "don't" is checked as "don" followed
				// by an apostrophe.
				for (wordEnd = indexI; (wordEnd < nameBuf.Length) && char.IsLetter(nameBuf[wordEnd]); wordEnd++) ;

				bool thisWordIsCapped = false;
				bool thisWordIsPrefix = false;
				if (indexI < nameBuf.Length)
				{
					// Only a run of letters that starts the text or follows whitespace or
					// punctuation is checked; letters inside a longer run of mixed characters are
					// not.
					if ((indexI == 0) || char.IsWhiteSpace(nameBuf[indexI - 1]) || char.IsPunctuation(nameBuf[indexI - 1]))
					{
						string aWord;
						char firstLetter = nameBuf[indexI];
						// The first letter is lower-cased only when the previous word set neither
						// flag. So "And the" matches at the start, but a capitalised word right
						// after a joined or prefix word keeps its capital and fails to match.
						if (!prevWordCapped && !prevWordPrefix) firstLetter = char.ToLower(firstLetter);
						aWord = firstLetter + text.Substring(indexI + 1, wordEnd - indexI - 1);
						// A joined word may be followed by whitespace, punctuation or the end of
						// the text. thisWordIsCapped just records that it matched joinedWords.
						if ((wordEnd >= nameBuf.Length) || char.IsWhiteSpace(nameBuf[wordEnd]) || char.IsPunctuation(nameBuf[wordEnd]))
						{
							foreach (string joinedWord in joinedWords)
								if (joinedWord == aWord)
								{
									thisWordIsCapped = true;
									// Joining happens only when the previous word also matched and
									// this word is directly preceded by a space, not by
									// punctuation.
									if (prevWordCapped && ((indexI == 0) || (nameBuf[indexI - 1] == ' ')))
										newCaps = true;
									break;
								}
						}
						if (!thisWordIsCapped)
						{
							// A prefix word must be followed by a plain space or the end of the
							// text.
							if ((wordEnd >= nameBuf.Length) || (nameBuf[wordEnd] == ' '))
							{
								foreach (string prefixWord in prefixWords)
									if (prefixWord == aWord)
									{
										thisWordIsPrefix = true;
										break;
									}
							}
						}
					}
				}
				if (newCaps)
				{
					// Converts the run of spaces between the previous word's end and this word.
					// The run stops at the first non-space character, so punctuation between the
					// words leaves the spaces in place.
					for (int j = lastWordEnd; (j < indexI) && (nameBuf[j] == ' '); j++) nameBuf[j] = '\u00A0';
				}
				// Both flags carry to the next word only when this word is followed directly by a
				// space; otherwise they are cleared, so "and, the" is not joined.
				if ((wordEnd < nameBuf.Length) && (nameBuf[wordEnd] == ' '))
				{
					prevWordCapped = thisWordIsCapped;
					prevWordPrefix = thisWordIsPrefix;
				}
				else
				{
					prevWordCapped = false;
					prevWordPrefix = false;
				}
				while ((wordEnd < text.Length) && (text[wordEnd] != ' ')) wordEnd++;
				// The scan resumes after the rest of the space-delimited token, so trailing
				// punctuation or digits in the token are skipped.
				lastWordEnd = wordEnd;
				indexI = wordEnd;
				while ((indexI < nameBuf.Length) && (nameBuf[indexI] == ' ')) indexI++;
			}
			return new string(nameBuf);
		}

		/// <summary>
		/// Only English cultures get a number sign. Others get U+0000, which CorrectNumericString
		/// treats as no sign.
		/// </summary>
		char getNumberSign(Pronto.BrailleCoding.BrailleCultureID ID)
		{
			if (ID.TwoLetterISOLanguageName != "en")
				return '\u0000';
			return '⠼';
		}

		/// <summary>
		/// As getNumberSign, but for the capital sign used by CorrectAutocapitalString.
		/// </summary>
		char getCapitalSign(Pronto.BrailleCoding.BrailleCultureID ID)
		{
			if (ID.TwoLetterISOLanguageName != "en")
				return '\u0000';
			return '⠠';
		}

		/// <summary>
		/// Six named tables from the same file, all loaded with LCID 1033. spellBraille chooses
		/// among them by culture, grade and whether the cell is part of a number.
		/// </summary>
		private void loadSpellingTables()
		{
			grade2BrailleSpellings = new BrailleSpellings("English.btb", 1033, "Grade 2");
			grade1BrailleSpellings = new BrailleSpellings("English.btb", 1033, "Grade 1");
			numberBrailleSpellingsUSA = new BrailleSpellings("English.btb", 1033, "USA Numeric");
			numberBrailleSpellingsUK = new BrailleSpellings("English.btb", 1033, "UK Numeric");
			spanishSpellingsUSA = new BrailleSpellings("English.btb", 1033, "USA Spanish");
			spanishNumberBrailleSpellingsUSA = new BrailleSpellings("English.btb", 1033, "USA Spanish Numeric");
		}
		BrailleSpellings grade2BrailleSpellings;
		BrailleSpellings grade1BrailleSpellings;
		BrailleSpellings numberBrailleSpellingsUSA;
		BrailleSpellings numberBrailleSpellingsUK;
		BrailleSpellings spanishSpellingsUSA;
		BrailleSpellings spanishNumberBrailleSpellingsUSA;

		/// <summary>
		/// Returns the spelled name of the single braille cell at cursor in word. It returns null
		/// unless one of the two cultures is English, the cell is in the 6-dot range U+2800–U+283F,
		/// and the code is grade1 or grade2.
		/// </summary>
		Pronto.BrailleCoding.BrailleString spellBraille(string word, Pronto.BrailleCoding.BrailleCultureID ID, int cursor)
		{
			CultureInfo ci = new CultureInfo(ID.LCID);
			CultureInfo ci2 = new CultureInfo(ID.SecondaryLanguage);
			if ((ci.TwoLetterISOLanguageName != "en") && (ci2.TwoLetterISOLanguageName != "en")) return null;
			char c = word[cursor];
			// A space is treated as the blank cell U+2800 so it can be spelled.
			if (c == ' ') c = '\u2800';
			if ((c < 0x2800) || (c > 0x283F)) return null;
			if (ID.Code != enBrailleCodes.grade1 &&
				ID.Code != enBrailleCodes.grade2) return null;

			// Use the number spelling only when the cell is part of a number
			// (commas, periods, colons and semicolons are spelled as part of a number)
			bool findNumber = false;
			// The number search runs only when the cursor is past the start and the cell can begin
			// a number. It walks left through cells in AllowedInNumber and stops at the first cell
			// outside that set.
			if ((cursor > 0) && (allowedAtStartOfNumber.IndexOf(c) != -1))
			{
				char nsign = getNumberSign(ID);
				int index;
				for (index = cursor - 1; index >= 0; index--)
				{
					if (word[index] == nsign)
					{
						// A number sign counts at once only when it is at the very start of the
						// word or the code is grade 1. For grade 2 the sign elsewhere is checked
						// by the test below.
						if (index == 0 || ID.Code == Pronto.BrailleCoding.enBrailleCodes.grade1)
						{
							findNumber = true;
							break;
						}
					}
					// '-' is allowed in any number
					if (AllowedInNumber.IndexOf(word[index]) == -1) break;
				}
				// For a grade 2 number sign inside the word, the cell is part of a number if the
				// cell just before the sign is in PriorToAnumberSign, or if every cell from the
				// sign back to the word start is in AllowedBeforeaNumber (index reaching -1).
				if ((index > 0) && (word[index] == nsign))
				{
					if (PriorToAnumberSign.IndexOf(word[index - 1]) != -1)
					{
						findNumber = true;
					}
					else
					{
						while (index >= 0)
						{
							if (AllowedBeforeaNumber.IndexOf(word[index]) == -1) break;
							index--;
						}
					}
					if (index < 0) findNumber = true;
				}
			}
			string s = null;
			if (findNumber)
			{
				BrailleSpellings which;
				// The number table is the Spanish one for Spanish with an en-US secondary
				// language, the USA one for en-US, and the UK one otherwise.
				if ((ci.TwoLetterISOLanguageName == "es" && ci2.Name == "en-US"))
					which = spanishNumberBrailleSpellingsUSA;
				else if (ci.Name == "en-US")
					which = numberBrailleSpellingsUSA;
				else
					which = numberBrailleSpellingsUK;
				s = which.findSpelling(c);
			}
			// Also used when a number table has no entry for the cell; the ordinary table is then
			// chosen by Spanish, grade 1 or grade 2.
			if (s == null)
			{
				BrailleSpellings which;
				if ((ci.TwoLetterISOLanguageName == "es" && ci2.Name == "en-US"))
					which = spanishSpellingsUSA;
				else if (ID.Code == Pronto.BrailleCoding.enBrailleCodes.grade1)
					which = grade1BrailleSpellings;
				else
					which = grade2BrailleSpellings;
				s = which.findSpelling(c);
			}
			// The spelling is tagged with a Unicode-code ID in the primary culture's language.
			Pronto.BrailleCoding.BrailleString result = new Pronto.BrailleCoding.BrailleString(s, new Pronto.BrailleCoding.BrailleCultureID(ci.TwoLetterISOLanguageName, Pronto.BrailleCoding.enBrailleCodes.unicode, ""));
			return result;
		}

		/// <summary>
		/// Each character from 0x60 to 0x7F has bit 0x20 cleared, so 'a' (0x61) becomes 0x41. It is
		/// then looked up at index 0x21. Characters from 0x20 to 0x5F map through the table, and
		/// all other characters, including existing Unicode cells, pass through unchanged. The
		/// output has the same length as the input.
		/// </summary>
		private string AsciiBrailleToUnicode(string AbString, Pronto.BrailleCoding.BrailleCultureID bid)
		{
			char[] unt;
			int i;
			int ai;
			unt = new char[AbString.Length];

			for (i = 0; i < AbString.Length; i++)
			{
				ai = AbString[i];

				if (0x60 <= ai && ai <= 0x7F) ai &= ~0x20;
				if (0x20 <= ai && ai <= 0x5F) ai = ASCIIbrlToUnicodeBrl[ai - 0x20];

				unt[i] = (char)ai;
			}
			return new string(unt);
		}

		char[] UnicodeBrlToASCIIbrl;
		/// <summary>
		/// Inverts ASCIIbrlToUnicodeBrl into a 64-slot array indexed by cell offset from U+2800. A
		/// space entry fills slot 0, the blank cell.
		/// </summary>
		void createUnicodeToAsciiBrailleTable()
		{
			UnicodeBrlToASCIIbrl = new char[64];
			for (int index = 0; index < 64; index++)
			{
				int uchr = ASCIIbrlToUnicodeBrl[index];
				int achr = index + 0x20;
				// Codes 0x40 to 0x5E are stored in lower case (0x41 becomes 0x61), so
				// back-converted letters come out lower case. 0x5F is left as is.
				if (achr >= 0x40 && achr < 0x5F) achr |= 0x20;
				int pos;
				if (uchr == ' ')
						pos = 0;
					else 
				pos = uchr - 0x2800;
				UnicodeBrlToASCIIbrl[pos] = (char)achr;
			}
		}

		/// <summary>
		/// The inverse table is built lazily on first use. Cells U+2840–U+28FF lose their dot-7 and
		/// dot-8 bits before lookup, so U+2841 converts like U+2801. Other characters pass through.
		/// </summary>
		string UnicodeBrailleToAscii(string unicodeString, Pronto.BrailleCoding.BrailleCultureID bid, bool upperCase, bool uppercaseExt)
		{
			if (UnicodeBrlToASCIIbrl == null) createUnicodeToAsciiBrailleTable();
			int i;
			char[] asciiString = new char[unicodeString.Length];
			int ai;
			char ch;
			for (i = 0; i < unicodeString.Length; i++)
			{
				ai = unicodeString[i];
				if (0x2800 <= ai && ai <= 0x28FF)
				{
					if (ai >= 0x2840) ai &= ~0xC0;
					ai = UnicodeBrlToASCIIbrl[ai - 0x2800];
				}

				ch = (char)ai;

				if (upperCase && char.IsLower(ch))
					ch = char.ToUpper(ch);
				// With uppercaseExt, any character above 'z' has bit 0x20 cleared, so '{' (0x7B)
				// becomes '[' (0x5B). This uses ai, the mapped code.
				if (uppercaseExt && ch > 'z')
					ch = (char)(ai & ~0x20);
				asciiString[i] = ch;
			}
			return new string(asciiString);

		}

		/// <summary>
		/// Decides whether print text can go through forward translation. Reading use
		/// always passes.
		/// </summary>
		private bool IsSuitableForPrintToBraille(string str, Pronto.BrailleCoding.BrailleCultureID brailleCulture, Pronto.BrailleCoding.enBraillePurposes purpose)
		{
			// A no-break space is checked as a plain space. d is the next character, or '\0' at
			// the end of the string.
			char c = '\u0000';
			if (purpose == Pronto.BrailleCoding.enBraillePurposes.forReading)
				return true;
			for (int i = 0; i < str.Length; i++)
			{
				c = str[i];
				if (c == '\u00a0')
					c = ' ';
				char d;
				if (i < str.Length - 1)
					d = str[i + 1];
				else
					d = '\0';

				// Above 'z', only extendedCharacters pass for every culture, and spanishCharacters
				// pass only for "es". Any other character rejects the whole string.
				if (c > 'z')
				{
					if (extendedCharacters.IndexOf(c) == -1)
					{
						if (brailleCulture.TwoLetterISOLanguageName == "es")
						{
							if (spanishCharacters.IndexOf(c) == -1)
								return false;
						}
						else
							return false;
					}
				}
				else if (cantTranslate.IndexOf(c) != -1)
				{
					return false;
				}
				if (endWord.IndexOf(c) != -1)
				{
					if (d != '\0' && !char.IsWhiteSpace(d) && endWord.IndexOf(d) == -1)
					{
						// Number punctuation followed by a digit is allowed, so "1,000" passes
						// while "a,b" fails.
						if (allowedInNumber.IndexOf(c) == -1 || !char.IsDigit(str[i + 1]))
							return false;
					}
				}
				// A begin-word character after a non-space fails, so "a(b" is rejected. A straight
				// double quote appears in both begWord and endWord, so it must satisfy both rules.
				if (begWord.IndexOf(c) != -1)
				{
					if (i > 0 && !char.IsWhiteSpace(str[i - 1]))
						return false;
				}
			}
			return true;
		}

		// Capital signs and double quotation marks can appear within contracted braille.

		private int G2IsEndSentence(string word)
		{
			//Remove white space on the End
			string NWord = word.TrimEnd(spaceTab);
			// Returns 1 for a sentence end and 0 otherwise. An empty or all-space word, or one
			// made only of line-end characters, is not a sentence end.
			if (NWord == "")
				return 0;

			//If the last character is not an end sentence sign, exit
			if (sentenceDelimiters.IndexOf(NWord[NWord.Length - 1]) == -1)
				return 0;

			// If is all spaces up to a delimiter character it is not an end of sentence
			if (NWord.TrimEnd(eolDelimiters) == "")  
					return 0;

			//Is not the end of sentence if only a quote sign remains without capital signs
			NWord = NWord.Trim(capitalSign);
			// Capital signs are trimmed from both ends, so "⠠⠦" reduces to this single cell and is
			// not a sentence end. G1IsEndSentence has no such step and returns 1 for it.
			if (NWord == "⠦")
					return 0;

			//All others are end of sentences
			return 1;

		}

		/// <summary>
		/// Same rules as G2IsEndSentence, without the capital-sign and single-cell check.
		/// </summary>
		private int G1IsEndSentence(string word)
		{
			//Remove white space on the End
			string NWord = word.TrimEnd(spaceTab);
			if (NWord == "")
				return 0;

			//If the last character is not an end sentence sign, exit
			if (sentenceDelimiters.IndexOf(NWord[NWord.Length - 1]) == -1)
				return 0;

			// If is all spaces up to a delimiter character it is not an end of sentence
			if (NWord.TrimEnd(eolDelimiters) == "")
				return 0;

			//All others are end of sentences
			return 1;
		}
		
		/// <summary>
		/// Only in context 0 and for English does it prepend the number sign, and only when the
		/// first cell is one of NumberCodes; it then returns true. "⠁" becomes "⠼⠁". Content must
		/// not be empty.
		/// </summary>
		private bool CorrectNumericString(Pronto.BrailleCoding.BrailleString BrlStr)
		{
			char nsign = getNumberSign(BrlStr.BrlCuID);
			if ((BrlStr.BrlCuID.Context() == 0) && (nsign != 0))
			{
				if (NumberCodes.IndexOf(BrlStr.content[0]) == -1) return false;
				BrlStr.content = nsign + BrlStr.content;
				return true;
			}
			return false;
		}

		/// <summary>
		/// In context 0, adds one capital sign for Initial or two for All, unless the content
		/// already starts with one. Content must not be empty.
		/// </summary>
		private bool CorrectAutocapitalString(Pronto.BrailleCoding.BrailleString BrlStr, Pronto.BrailleCoding.enCapitalizationOption capOption)
		{
			char csign = getCapitalSign(BrlStr.BrlCuID);
			if ((BrlStr.BrlCuID.Context() == 0) && (csign != 0))
			{
				// The prepending steps run only when the content does not already start with a
				// capital sign.
				if ((BrlStr.content[0] != csign))
				{
					if (capOption == enCapitalizationOption.Initial || capOption == enCapitalizationOption.All)
					{
						if (capOption == enCapitalizationOption.All) 
							BrlStr.content = csign + BrlStr.content;
						BrlStr.content = csign + BrlStr.content;
					}
				}
			}
			// Every path returns false, so a caller can see the change only through
			// BrlStr.content.
			return false;
		}
	}
	#endregion
}
