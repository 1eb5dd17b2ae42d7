/*
 * Edits a number with an optional scale suffix and an optional base unit, such as "1500 mV", and
 * rewrites it in normalised form. Setting Text turns commas into dots and runs ParseText.
 * ParseText strips the base unit, splits the rest into a numeric Value and a suffix Unit, and
 * converts both. Where scaling applies, CorrectUnit then steps the suffix through MultiplerUp or
 * MultiplerDown until the magnitude lies in [1, 1000). UpdateText writes the result back through
 * Text with mParseText cleared, so the write is not parsed again. MultiplierNames,
 * MultiplierValues and MultiplerParser map suffix letters and "eN" exponents to powers of ten.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using System.Globalization;

using static Studio.Data.Driver.ISetting;

namespace Studio.View.Controls
{
  public class CCTextBoxValue : TextBox
  {
    /// <summary>
    /// Holds the unit text found in the input: the base unit if the text ended with it, with any
    /// suffix that is not a scale name put in front, otherwise the base unit itself; it is empty
    /// after a format error. UnitChanged compares it with BaseUnit, so with BaseUnit "V" the text
    /// "5 A" gives "A" and reports a change.
    /// </summary>
    string mNewUnit = string.Empty;
    bool mMultipliersAllowed = true;
    bool mShowExp = true;
    /// <summary>
    /// UpdateText clears this while it writes Text, so the setter does not call ParseText again.
    /// </summary>
    bool mParseText = true;
    /// <summary>
    /// OnValidated clears this so ParseText refreshes the parsed values but leaves the typed text
    /// as it is.
    /// </summary>
    bool mUpdate = true;

    tagDataType mSettingType;
    [Browsable(false)]
    public tagDataType SettingType
    {
      get { return mSettingType; }
      set { mSettingType = value; }
    }
    /// <summary>
    /// mBaseValue times mMultipler is the parsed number; CorrectUnit rescales both together so the
    /// product stays the same.
    /// </summary>
    double mMultipler;
    double mBaseValue;
    string mBaseUnit;
    /// <summary>
    /// mCurrValue and mCurrUnit back Value and Unit: the numeric text and the scale suffix that
    /// ParseText splits out.
    /// </summary>
    string mCurrValue;
    string mCurrUnit;
    bool mWrongFormat;
    bool mShowFour;

    private IContainer components;

    public CCTextBoxValue()
    {
      InitializeComponent();
    }

    public bool ShowFour
    {
      get { return mShowFour; }
      set { mShowFour = value; }
    }

    public bool ShowExp
    {
      get { return mShowExp; }
      set { mShowExp = value; }
    }

    public override string Text
    {
      get
      {
        // Commas are read back as dots, so the parser and GetUnit see a single decimal separator
        // whatever the user typed.
        return base.Text.Replace(',', '.');
      }
      set
      {
        string valuestr = "";
        if (!string.IsNullOrEmpty(value))
        {
          valuestr = value.Replace(',', '.');
        }

        base.Text = valuestr;
        if (mParseText)
        {
          ParseText();
        }
      }
    }

    [DefaultValue("")]
    public string BaseUnit
    {
      get { return mBaseUnit; }
      set { mBaseUnit = value; }
    }

    [Browsable(false)]
    public bool UnitChanged
    {
      get { return !(mBaseUnit == mNewUnit); }
    }

    [Browsable(false)]
    public bool WrongFormat
    {
      get { return mWrongFormat; }
    }

    [Browsable(false)]
    public string Value
    {
      get { return mCurrValue; }
      set { mCurrValue = value; }
    }

    [Browsable(false)]
    public double Multipler
    {
      // Reports 1 once MultipliersAllowed has been set false.
      get { return mMultipliersAllowed ? mMultipler : 1; }
    }

    [Browsable(false)]
    public double ValueDouble
    {
      // For "2 e-9" this is 2 × 1e-9; after "1500 m" with base unit "V" is normalised, it is 1.5 ×
      // 1.
      get { return mBaseValue * mMultipler; }
    }

    [Browsable(false)]
    public string Value4D
    {
      get { return Conversions.ToDotFormatCut3(mBaseValue); }
    }

    [Browsable(false)]
    public string Unit
    {
      get { return mCurrUnit; }
      set { mCurrUnit = value; }
    }

    public override string ToString()
    {
      return Text;
    }

    public bool MultipliersAllowed
    {
      set { mMultipliersAllowed = value; }
    }

    public string GetUnit()
    {
      string unit = "";
      string txt = Text;
      // Walks back from the end and collects every non-digit character, so "1.5 kV" yields "kV"
      // and text ending in a digit yields an empty string.
      while (txt.Length > 0 && !Char.IsDigit(txt[txt.Length - 1]))
      {
        unit = unit.Insert(0, txt[txt.Length - 1].ToString());
        txt = txt.Remove(txt.Length - 1);
      }
      return unit.Trim();
    }

    private void ParseText()
    {
      lock (this)
      {
        mWrongFormat = false;
        mNewUnit = string.Empty;

        string sText = Text.Trim();

        // Empty text counts as a format error. mBaseValue and mMultipler keep their earlier
        // values, so ValueDouble still returns the last parsed number.
        if (string.IsNullOrEmpty(sText))
        {
          mCurrValue = string.Empty;
          mCurrUnit = string.Empty;
          mWrongFormat = true;
          return;
        }

        // The base unit is cut off first, so only the number and the scale suffix are left to
        // split.
        if (!string.IsNullOrEmpty(BaseUnit) && sText.EndsWith(BaseUnit))
        {
          sText = sText.Remove(sText.Length - BaseUnit.Length);
          mNewUnit = BaseUnit;
        }
        //разделяем строку на число и множитель
        bool before = true;
        bool isdot = false;
        bool isminus = true;
        StringBuilder sbValue = new StringBuilder();
        StringBuilder sbMult = new StringBuilder();
        // The number ends at the first character that is neither a digit nor a dot, or at a second
        // dot. A minus stays in the number only as the first character, because isminus is cleared
        // after it. Everything from the break on, digits included, goes into the suffix, so
        // "-12k5" gives "-12" and "k5", and the space in "1.5 " gives an empty suffix after
        // trimming.
        for (int i = 0; i < sText.Length; i++)
        {
          char ch = sText[i];
          bool num = char.IsDigit(ch);
          bool isdotch = ch.Equals('.');
          bool isminusch = ch.Equals('-');
          if ((!num && !isdotch || isdotch && isdot) && !(isminus && isminusch) && before)
          {
            before = false;
          }
          else if (isdotch)
          {
            isdot = true;
          }
          if (isminus)
          {
            isminus = false;
          }
          if (before)
          {
            sbValue.Append(ch);
          }
          else
          {
            sbMult.Append(ch);
          }
        }

        // No digits at all, or a lone minus, reads as 0.
        if (string.IsNullOrEmpty(sbValue.ToString()) || sbValue.ToString().Equals("-"))
        {
          Value = "0";
        }
        else
        {
          Value = sbValue.ToString().Trim();
        }
        Unit = sbMult.ToString().Trim();

        // A suffix that is not a scale name is treated as unit text and put in front of the unit
        // already found.
        if (!MultiplerParser.IsMultiplierName(Unit))
        {
          mNewUnit = mNewUnit.Insert(0, Unit);
        }
        if (string.IsNullOrEmpty(mNewUnit))
        {
          mNewUnit = mBaseUnit;
        }
        try
        {
          // Only FormatException is caught here; it clears the parsed text and the unit and marks
          // the format as wrong.
          mBaseValue = Conversions.ConvertToDouble(Value);
          mMultipler = MultiplerParser.ToDouble(Unit);
        }
        catch (FormatException)
        {
          mCurrValue = string.Empty;
          mCurrUnit = string.Empty;
          mNewUnit = string.Empty;
          mWrongFormat = true;
          return;
        }
        CorrectUnit();
      }

      // This runs outside the lock, and UpdateText takes the lock again itself.
      if (!WrongFormat && mUpdate)
      {
        UpdateText();
      }
    }

    /// <summary>
    /// Rescales mBaseValue by factors of 1000 until its magnitude lies in [1, 1000), stepping Unit
    /// one prefix per factor and recomputing mMultipler so ValueDouble stays the same. With
    /// BaseUnit "V", 1500 with "m" becomes 1.5 with an empty Unit. Zero and values already in range
    /// are left alone.
    /// </summary>
    private void CorrectUnit()
    {
      // Without a base unit, Value is reformatted even when mShowExp is off.
      if (string.IsNullOrEmpty(mBaseUnit))
      {
        if (ShowFour)
          Value = Conversions.ToDotFormatCut3(mBaseValue);
        else
          Value = Conversions.ToDotFormat(mBaseValue);
      }

      //если стоит свойство показывать множители, то корректируем их согласно доп условиям, иначе, выводим значение, как есть, мнодители не показываем
      if (!mShowExp) return;

      // Scaling applies only to an empty suffix or a known scale suffix; a suffix that carries
      // unit text stays as typed.
      if (mMultipliersAllowed && (string.IsNullOrEmpty(Unit) || MultiplerParser.IsMultiplierName(Unit)))
      {
        double checkValue = Math.Abs(mBaseValue);
        if (checkValue > 0 && checkValue < 1)
        {
          while (checkValue > 0 && checkValue < 1)
          {
            MultiplerDown();
            mBaseValue *= 1000;
            if (ShowFour)
              Value = Conversions.ToDotFormatCut3(mBaseValue);
            else
              Value = Conversions.ToDotFormat(mBaseValue);
            mMultipler = MultiplerParser.ToDouble(Unit);
            checkValue *= 1000;
          }
        }
        else if (checkValue >= 1000)
        {
          while (checkValue >= 1000)
          {
            MultiplerUp();
            mBaseValue /= 1000;
            if (ShowFour)
              Value = Conversions.ToDotFormatCut3(mBaseValue);
            else
              Value = Conversions.ToDotFormat(mBaseValue);
            mMultipler = MultiplerParser.ToDouble(Unit);
            checkValue /= 1000;
          }
        }
      }
    }

    /// <summary>
    /// Moves Unit one step down, to a factor 1000 times smaller, and accepts either the letter or
    /// the matching "eN" form. Below atto it goes to "e-21"; past that it subtracts 3 from the
    /// exponent, so "e-21" becomes "e-24". A suffix with no readable exponent is left unchanged.
    /// </summary>
    private void MultiplerDown()
    {
      if (string.IsNullOrEmpty(Unit) || Unit.Equals("e0"))
      {
        Unit = MultiplierNames.Milli;
      }
      else if (Unit.Equals(MultiplierNames.Milli) || Unit.Equals("e-3"))
      {
        Unit = MultiplierNames.Micro;
      }
      else if (Unit.Equals(MultiplierNames.Micro) || Unit.Equals("e-6"))
      {
        Unit = MultiplierNames.Nano;
      }
      else if (Unit.Equals(MultiplierNames.Nano) || Unit.Equals("e-9"))
      {
        Unit = MultiplierNames.Pico;
      }
      else if (Unit.Equals(MultiplierNames.Pico) || Unit.Equals("e-12"))
      {
        Unit = MultiplierNames.Femto;
      }
      else if (Unit.Equals(MultiplierNames.Femto) || Unit.Equals("e-15"))
      {
        Unit = MultiplierNames.Atto;
      }
      else if (Unit.Equals(MultiplierNames.Atto) || Unit.Equals("e-18"))
      {
        Unit = "e-21";
      }
      else if (Unit.Equals("e21"))
      {
        Unit = MultiplierNames.Exa;
      }
      else if (Unit.Equals(MultiplierNames.Exa) || Unit.Equals("e18"))
      {
        Unit = MultiplierNames.Peta;
      }
      else if (Unit.Equals(MultiplierNames.Peta) || Unit.Equals("e15"))
      {
        Unit = MultiplierNames.Tera;
      }
      else if (Unit.Equals(MultiplierNames.Tera) || Unit.Equals("e12"))
      {
        Unit = MultiplierNames.Giga;
      }
      else if (Unit.Equals(MultiplierNames.Giga) || Unit.Equals("e9"))
      {
        Unit = MultiplierNames.Mega;
      }
      else if (Unit.Equals(MultiplierNames.Mega) || Unit.Equals("e6"))
      {
        Unit = MultiplierNames.Kilo;
      }
      else if (Unit.Equals(MultiplierNames.Kilo) || Unit.Equals("e3"))
      {
        Unit = string.Empty;
      }
      else
      {
        int expPower = MultiplerParser.GetExpPower(Unit);
        if (expPower != 0)
        {
          expPower -= 3;
          Unit = string.Format(CultureInfo.InvariantCulture, "{0}{1}", MultiplierNames.Power, expPower);
        }
      }
      if (CheckEFormatConditions(mBaseUnit))
      {
        Unit = MultiplerParser.ToPowerString(MultiplerParser.ToDouble(Unit));
      }
    }

    /// <summary>
    /// Steps Unit one factor of 1000 up along the same chain as MultiplerDown in reverse. Above exa
    /// it goes to "e21", and beyond that it adds 3 to the exponent, so "e21" becomes "e24".
    /// </summary>
    private void MultiplerUp()
    {
      if (string.IsNullOrEmpty(Unit) || Unit.Equals("e0"))
      {
        Unit = MultiplierNames.Kilo;
      }
      else if (Unit.Equals(MultiplierNames.Kilo) || Unit.Equals("e3"))
      {
        Unit = MultiplierNames.Mega;
      }
      else if (Unit.Equals(MultiplierNames.Mega) || Unit.Equals("e6"))
      {
        Unit = MultiplierNames.Giga;
      }
      else if (Unit.Equals(MultiplierNames.Giga) || Unit.Equals("e9"))
      {
        Unit = MultiplierNames.Tera;
      }
      else if (Unit.Equals(MultiplierNames.Tera) || Unit.Equals("e12"))
      {
        Unit = MultiplierNames.Peta;
      }
      else if (Unit.Equals(MultiplierNames.Peta) || Unit.Equals("e15"))
      {
        Unit = MultiplierNames.Exa;
      }
      else if (Unit.Equals(MultiplierNames.Exa) || Unit.Equals("e18"))
      {
        Unit = "e21";
      }
      else if (Unit.Equals("e-21"))
      {
        Unit = MultiplierNames.Atto;
      }
      else if (Unit.Equals(MultiplierNames.Atto) || Unit.Equals("e-18"))
      {
        Unit = MultiplierNames.Femto;
      }
      else if (Unit.Equals(MultiplierNames.Femto) || Unit.Equals("e-15"))
      {
        Unit = MultiplierNames.Pico;
      }
      else if (Unit.Equals(MultiplierNames.Pico) || Unit.Equals("e-12"))
      {
        Unit = MultiplierNames.Nano;
      }
      else if (Unit.Equals(MultiplierNames.Nano) || Unit.Equals("e-9"))
      {
        Unit = MultiplierNames.Micro;
      }
      else if (Unit.Equals(MultiplierNames.Micro) || Unit.Equals("e-6"))
      {
        Unit = MultiplierNames.Milli;
      }
      else if (Unit.Equals(MultiplierNames.Milli) || Unit.Equals("e-3"))
      {
        Unit = string.Empty;
      }
      else
      {
        int expPower = MultiplerParser.GetExpPower(Unit);
        if (expPower != 0)
        {
          expPower += 3;
          Unit = string.Format(CultureInfo.InvariantCulture, "{0}{1}", MultiplierNames.Power, expPower);
        }
      }
      if (CheckEFormatConditions(mBaseUnit))
      {
        Unit = MultiplerParser.ToPowerString(MultiplerParser.ToDouble(Unit));
      }
    }

    /// <summary>
    /// Returns true for a null or empty unit, for any unit containing ":", and for exactly "PU".
    /// </summary>
    private static bool CheckEFormatConditions(string unit)
    {
      if (string.IsNullOrEmpty(unit)
        || unit.Contains(":")
        || unit.Equals("PU"))
      {
        return true;
      }
      return false;
    }

    /// <summary>
    /// Writes the number, a space, the suffix and the base unit, such as "1.5 V" or "1.5 e3". When
    /// this text is parsed again, the space ends the number and trims away to an empty suffix.
    /// </summary>
    private void UpdateText()
    {
      if (WrongFormat) return;
      lock (this)
      {
        mParseText = false;
        Text = string.Format(CultureInfo.InvariantCulture, "{0} {1}{2}", ShowFour ? Value4D : Value, Unit, BaseUnit);
        mParseText = true;
      }
    }

    protected override void OnValidated(EventArgs e)
    {
      base.OnValidated(e);
      mUpdate = false;
      ParseText();
      mUpdate = true;
    }

    /// <summary>
    /// Runs the validation reparse on demand; base.OnValidated also raises the Validated event to
    /// its handlers.
    /// </summary>
    public new void Validate()
    {
      OnValidated(EventArgs.Empty);
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      components = new Container();
    }
  }

  /// <summary>
  /// The scale letters are case-sensitive: "m" is milli and "M" mega, "p" is pico and "P" peta. "e"
  /// starts an exponent suffix such as "e-9".
  /// </summary>
  public static class MultiplierNames
  {
    public static readonly string Atto = "a";
    public static readonly string Femto = "f";
    public static readonly string Pico = "p";
    public static readonly string Nano = "n";
    public static readonly string Micro = "u";
    public static readonly string Milli = "m";
    public static readonly string Kilo = "k";
    public static readonly string Mega = "M";
    public static readonly string Giga = "G";
    public static readonly string Tera = "T";
    public static readonly string Peta = "P";
    public static readonly string Exa = "E";
    public static readonly string Power = "e";
  }

  /// <summary>
  /// Holds the power of ten for each letter. The ends at 1e-21 and 1e21 have no letter and appear
  /// as "e-21" and "e21".
  /// </summary>
  public static class MultiplierValues
  {
    public static readonly double Tiny = 1E-21;
    public static readonly double Atto = 1E-18;
    public static readonly double Femto = 1E-15;
    public static readonly double Pico = 1E-12;
    public static readonly double Nano = 1E-9;
    public static readonly double Micro = 1E-6;
    public static readonly double Milli = 1E-3;
    public static readonly double One = 1;
    public static readonly double Kilo = 1E3;
    public static readonly double Mega = 1E6;
    public static readonly double Giga = 1E9;
    public static readonly double Tera = 1E12;
    public static readonly double Peta = 1E15;
    public static readonly double Exa = 1E18;
    public static readonly double Vbig = 1E21;
  }

  public static class MultiplerParser
  {
    /// <summary>
    /// Reads a suffix as a factor. Text ending in a digit is read as an exponent after the first e
    /// or E, so "e-9" gives 10^-9. Otherwise only a single trailing letter that does not follow
    /// another letter is looked up, so "m" gives 1e-3 and "mV" gives 1. Anything unknown or
    /// unreadable returns 1.
    /// </summary>
    public static double ToDouble(string source)
    {
      if (!string.IsNullOrEmpty(source))
      {
        if (Char.IsDigit(source, source.Length - 1))
        {
          int indexExp = source.IndexOfAny(new char[] { 'e', 'E' });
          if (indexExp > -1 && indexExp < source.Length - 1)
          {
            string strExpPower = source.Substring(indexExp + 1);
            try
            {
              return Math.Pow(10, Conversions.ConvertToDouble(strExpPower));
            }
            catch
            {
              return 1;
            }
          }
        }
        else if (source.Length == 1 || (source.Length > 1 && !Char.IsLetter(source[source.Length - 2])))
        {
          string temp = source[source.Length - 1].ToString();
          if (temp.Equals(MultiplierNames.Atto)) return MultiplierValues.Atto;
          if (temp.Equals(MultiplierNames.Femto)) return MultiplierValues.Femto;
          if (temp.Equals(MultiplierNames.Pico)) return MultiplierValues.Pico;
          if (temp.Equals(MultiplierNames.Nano)) return MultiplierValues.Nano;
          if (temp.Equals(MultiplierNames.Micro)) return MultiplierValues.Micro;
          if (temp.Equals(MultiplierNames.Milli)) return MultiplierValues.Milli;
          if (temp.Equals(MultiplierNames.Kilo)) return MultiplierValues.Kilo;
          if (temp.Equals(MultiplierNames.Mega)) return MultiplierValues.Mega;
          if (temp.Equals(MultiplierNames.Giga)) return MultiplierValues.Giga;
          if (temp.Equals(MultiplierNames.Tera)) return MultiplierValues.Tera;
          if (temp.Equals(MultiplierNames.Peta)) return MultiplierValues.Peta;
          if (temp.Equals(MultiplierNames.Exa)) return MultiplierValues.Exa;
        }
      }
      return 1;
    }

    /// <summary>
    /// Matches by exact equality only; any other factor, such as 100, comes back as a power string,
    /// "e2".
    /// </summary>
    public static string ToString(double mult)
    {
      if (mult.Equals(MultiplierValues.Atto)) return MultiplierNames.Atto;
      if (mult.Equals(MultiplierValues.Femto)) return MultiplierNames.Femto;
      if (mult.Equals(MultiplierValues.Pico)) return MultiplierNames.Pico;
      if (mult.Equals(MultiplierValues.Nano)) return MultiplierNames.Nano;
      if (mult.Equals(MultiplierValues.Micro)) return MultiplierNames.Micro;
      if (mult.Equals(MultiplierValues.Milli)) return MultiplierNames.Milli;
      if (mult.Equals(MultiplierValues.One)) return string.Empty;
      if (mult.Equals(MultiplierValues.Kilo)) return MultiplierNames.Kilo;
      if (mult.Equals(MultiplierValues.Mega)) return MultiplierNames.Mega;
      if (mult.Equals(MultiplierValues.Giga)) return MultiplierNames.Giga;
      if (mult.Equals(MultiplierValues.Tera)) return MultiplierNames.Tera;
      if (mult.Equals(MultiplierValues.Peta)) return MultiplierNames.Peta;
      if (mult.Equals(MultiplierValues.Exa)) return MultiplierNames.Exa;
      return ToPowerString(mult);
    }

    /// <summary>
    /// Log10 is formatted with the current culture, and a factor that is not a power of ten gives a
    /// fractional exponent.
    /// </summary>
    public static string ToPowerString(double mult)
    {
      return MultiplierNames.Power + Math.Log10(mult).ToString();
    }

    /// <summary>
    /// Returns 0 when there is no exponent or it does not parse as an integer, which MultiplerUp
    /// and MultiplerDown treat as no change; "e+6" gives 6.
    /// </summary>
    public static int GetExpPower(string expStr)
    {
      int power = 0;
      int indexExp = expStr.IndexOfAny(new char[] { 'e', 'E' });
      if (indexExp > -1 && indexExp < expStr.Length - 1)
      {
        string strExpPower = expStr.Substring(indexExp + 1);
        try
        {
          power = Int32.Parse(strExpPower, CultureInfo.InvariantCulture);
        }
        catch
        {
        }
      }
      return power;
    }

    /// <summary>
    /// Uses the same split as ParseText but returns only the number part, or "0" when that part is
    /// empty or a lone minus; "-12k5" gives "-12".
    /// </summary>
    public static string GetBaseValue(string value)
    {
      bool before = true;
      bool isdot = false;
      bool isminus = true;

      StringBuilder sbValue = new StringBuilder();

      string text = value.Trim();

      for (int i = 0; i < text.Length; i++)
      {
        char ch = text[i];
        bool num = Char.IsDigit(ch);
        bool isdotch = ch.Equals('.');
        bool isminusch = ch.Equals('-');
        if ((!num && !isdotch || isdotch && isdot) && !(isminus && isminusch) && before)
        {
          before = false;
        }
        else if (isdotch)
        {
          isdot = true;
        }
        if (isminus)
        {
          isminus = false;
        }
        if (before)
        {
          sbValue.Append(ch);
        }
      }

      if (string.IsNullOrEmpty(sbValue.ToString()) || sbValue.ToString().Equals("-"))
      {
        return "0";
      }

      return sbValue.ToString().Trim();
    }

    /// <summary>
    /// Returns true for a single scale letter, or for e or E followed by an optional sign and at
    /// least one digit. "e-9" and "E5" pass; "e", "e-" and "e5x" do not.
    /// </summary>
    public static bool IsMultiplierName(string name)
    {
      if (name.Equals(MultiplierNames.Atto)
      || name.Equals(MultiplierNames.Femto)
      || name.Equals(MultiplierNames.Pico)
      || name.Equals(MultiplierNames.Nano)
      || name.Equals(MultiplierNames.Micro)
      || name.Equals(MultiplierNames.Milli)
      || name.Equals(MultiplierNames.Kilo)
      || name.Equals(MultiplierNames.Mega)
      || name.Equals(MultiplierNames.Giga)
      || name.Equals(MultiplierNames.Tera)
      || name.Equals(MultiplierNames.Peta)
      || name.Equals(MultiplierNames.Exa)
      )
        return true;

      if (name.StartsWith("e") || name.StartsWith("E"))
        name = name.Remove(0, 1);
      else
        return false;
      if (name.StartsWith("-") || name.StartsWith("+"))
        name = name.Remove(0, 1);

      if (name.Length == 0)
        return false;

      while (name.Length > 0)
      {
        if (Char.IsDigit(name[0]))
          name = name.Remove(0, 1);
        else
          return false;
      }
      return true;
    }
  }
}
