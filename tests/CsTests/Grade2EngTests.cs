using System;
using System.Collections;
using System.Linq;
using Pronto;
using Xunit;

/// <summary>
/// The English grade-2 translators (026), found as the program finds them: the type
/// "ProntoGrade2_ENG.Translators" of ProntoGrade2_ENG.dll, whose init() hands out Pronto.GradeTwo
/// objects. liblouis.DLL is the stand-in stubs/liblouis (Debian's liblouis, US English tables).
/// </summary>
public class Grade2EngTests
{
    static readonly object Translators =
        Activator.CreateInstance(Type.GetType("ProntoGrade2_ENG.Translators, ProntoGrade2_ENG", true));

    static GradeTwo Translator(string name)
    {
        var list = (ArrayList)Translators.GetType().GetMethod("init").Invoke(Translators, null);
        return list.Cast<GradeTwo>().Single(t => t.Name == name);
    }

    [Fact]
    public void Contracted_TheHouseIsInTheCity_GivesLiblouisGrade2AndBack()
    {
        var g2 = Translator("USA English contracted braille");
        // lou_translate en-us-g2.ctb gives ",! h|se is 9 ! c;y" (ASCII braille, as the editor holds it).
        string contracted = g2.DoContract("The house is in the city");
        Assert.Equal(",! h|se is 9 ! c;y", contracted);
        Assert.Equal("The house is in the city", g2.DoDecontract(contracted));
    }

    [Fact]
    public void EmptyTextStaysEmpty_DigitsGetTheNumberSign()
    {
        var g2 = Translator("USA English contracted braille");
        Assert.Equal("", g2.DoContract(""));
        Assert.Equal("", g2.DoDecontract(""));
        Assert.Equal("#bjbd", g2.DoContract("2024"));
        Assert.Equal("2024", g2.DoDecontract("#bjbd"));
    }

    [Fact]
    public void Spelling_ADigitAfterAHyphenAndTheNumberSign_GivesTheNumber()
    {
        // The shipped spelling tables are empty; for this case ⠁ is "1" as a number and "a" as a letter.
        string table = Pronto.Strings.Pathes.SpeechParser(1033) + "\\English.btb", shipped = System.IO.File.ReadAllText(table);
        try
        {
            System.IO.File.WriteAllText(table, "[Grade 2]\n0x2801=a\n[USA Numeric]\n0x2801=1\n");
            var codes = (System.Collections.Generic.List<Pronto.BrailleCoding.BrailleCodeObject>)
                Translators.GetType().GetMethod("GetTranslators").Invoke(Translators, null);
            var g2 = codes.Single(c => c.ToString() == "USA English contracted braille");
            // "pre-1990": the hyphen is the first cell that may stand before a number sign.
            Assert.Equal("1", g2.SpellBraille("⠏⠗⠑⠤⠼⠁⠊⠊⠚", g2.BrlCuID, 5).content);
        }
        finally
        {
            System.IO.File.WriteAllText(table, shipped);
        }
    }

    [Fact]
    public void GetTranslators_ListsContractedBraille_WhenItsSelfTestPasses()
    {
        // GetTranslators adds it only when "The" contracts to the capital sign and the one-cell "the".
        var codes = (System.Collections.Generic.List<Pronto.BrailleCoding.BrailleCodeObject>)
            Translators.GetType().GetMethod("GetTranslators").Invoke(Translators, null);
        Assert.Contains(codes, c => c.ToString() == "USA English contracted braille");
    }
}
