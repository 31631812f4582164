/*
 * Computes mean, population variance and standard deviation of double arrays, skipping NaN
 * entries; variance is the mean of squares minus the squared mean.
 */
using System;

namespace DContextEngine
{
  public static class Statistics
  {
    public static double MeanValue(double[] array)
    {
      double val = 0;
      double result = 0;
      int count = 0;
      for (int i = 0; i < array.Length; i++)
      {
        if (double.IsNaN(array[i]))
          continue;
        val += array[i];
        count++;
      }
      // With no non-NaN entries count is 0 and 0.0/0 yields NaN.
      result = val / count;
      return result;
    }

    public static double Variance(double[] array)
    {
      double MeanVal = MeanValue(array);
      return Variance(array, MeanVal);
    }

    public static double Variance(double[] array, double MeanValue)
    {
      double val = 0;
      double result = 0;
      int count = 0;
      for (int i = 0; i < array.Length; i++)
      {
        if (double.IsNaN(array[i]))
          continue;
        val += Math.Pow(array[i], 2);
        count++;
      }
      double tosubtract = val / count;
      // The given mean is used as is. For {1,2,3}: 14/3 − 2² ≈ 0.667.
      result = tosubtract - Math.Pow(MeanValue, 2);
      return result;
    }

    public static double StandardDeviation(double[] array)
    {
      return Math.Sqrt(Variance(array));
    }

    public static double StandardDeviation(double[] array, double MeanValue)
    {
      return Math.Sqrt(Variance(array, MeanValue));
    }
  }
}
