using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Studio.View.Controls
{
  /// <summary>
  /// Track bar that maps a double range onto integer positions starting at 1. Position 1 is
  /// DMinimum and Maximum is DMaximum exactly.
  /// </summary>
  public class CCTrackBar : TrackBar
  {
    double mDMinimum;
    int mDMultiplier;
    double mDMaximum;
    double mDStepSize;

    private IContainer components;

    double DMinimum
    {
      get { return mDMinimum; }
      set { mDMinimum = value; }
    }
    int DMultiplier
    {
      get { return mDMultiplier; }
      set { mDMultiplier = value; }
    }
    double DMaximum
    {
      get { return mDMaximum; }
      set { mDMaximum = value; }
    }
    double DStepSize
    {
      get { return mDStepSize; }
      set { mDStepSize = value; }
    }

    public double DValue
    {
      get
      {
        if (Value == Maximum)
        {
          return DMaximum;
        }
        // Decimal arithmetic keeps repeated steps such as 0.1 from drifting; the top position
        // returns DMaximum so a range that is not a whole number of steps still ends at the
        // maximum.
        return (double)((Value - 1) * ((decimal)DStepSize * DMultiplier) + (decimal)DMinimum);
      }
      set
      {
        // Rounds to the nearest position; the +1 lines up with Minimum = 1.
        Value = (int)((value - DMinimum) / (DStepSize * DMultiplier) + 0.5) + 1;
      }
    }

    public CCTrackBar()
    {
      mDMultiplier = 1;
      InitializeComponent();
    }

    //при инициализации устанавливаются новые значения для минимума, максимума, текущего значения и шага
    public int SetValues(double min, double max, double step, double curValue)
    {
      DMinimum = min;
      DMaximum = max;
      //если шаг не задан, то шаг задается по умолчанию
      if (step != 0)
      {
        DStepSize = step;
      }
      else
      {
        //по умолчанию шаг равен 0,00001 % от всего диапазона
        DStepSize = (DMaximum - DMinimum) / 10000000;
      }
      //значение, котоое будет возвращать метод
      int retsult;

      // Groups steps into DMultiplier steps per position when the step count would pass
      // Int32.MaxValue, e.g. 5e9 steps gives a multiplier of 3.
      double valStep = ((DMaximum - DMinimum) / DStepSize + 1) / Int32.MaxValue;
      if (valStep > 1)
      {
        DMultiplier = (int)Math.Ceiling(valStep);
      }
      else
      {
        DMultiplier = 1;
      }


      int steps = (int)((DMaximum - DMinimum) / (DStepSize * DMultiplier) + 0.5);
      Minimum = 1;
      Maximum = 1 + steps;

      //проверка вхождения заданного значения в диапазон
      if (curValue >= min && curValue <= max)
      {
        DValue = curValue;
        retsult = 0;
      }
      else if (curValue < min)
      {
        DValue = min;
        retsult = -1;
      }
      else
      {
        DValue = max;
        retsult = -2;
      }

      SetTickFrequency(steps);
      // Integer division happens before +0.5, so these are steps/4 and steps/20 rounded down; both
      // are kept at 1 or more so the keys always move the thumb.
      LargeChange = Math.Max(1, (int)(steps / 4 + 0.5));
      SmallChange = Math.Max(1, (int)(steps / 20 + 0.5));

      return retsult;
    }

    //установка нового текущего значения
    public void SetCurrentValue(double curValue)
    {
      if (curValue >= DMinimum && curValue <= DMaximum)
      {
        DValue = curValue;
      }
    }

    /// <summary>
    /// Picks the first divisor from 4 to 15 that splits steps evenly, then 3; otherwise one tick
    /// over the whole range below 100 steps, or steps/4 rounded down.
    /// </summary>
    private void SetTickFrequency(double steps)
    {
      for (int i = 4; i <= 15; i++)
      {
        if ((int)(steps / i) == (steps / i))
        {
          TickFrequency = (int)(steps / i);
          return;
        }
      }
      if ((int)(steps / 3) == (steps / 3))
      {
        TickFrequency = (int)(steps / 3);
      }
      else
      {
        if (steps < 100)
        {
          TickFrequency = (Maximum - Minimum);
        }
        else
        {
          TickFrequency = (int)(steps / 4);
        }
      }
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
}
