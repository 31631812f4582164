// Stands in for the product WPF control library IPSxControls: members the project designer (026) calls, written from its calls.
using System;

namespace IPSxControls
{
    public partial class ExpressionControl
    {
        /// <summary>The expression edited.</summary>
        public IPSxCore.Expression.ExpressionBase Expression { get; set; }
        /// <summary>The sample expressions offered.</summary>
        public System.Collections.ObjectModel.ObservableCollection<ExpressionSample> Samples { get; set; }
        /// <summary>The item the expression belongs to (the wizard's object).</summary>
        public object WizardObject { get; set; }
    }
    public static partial class ExpressionExtension
    {
        /// <summary>
        /// The samples (a new list when null) with the standard ones added after them: with system the program's variables
        /// (user, project), with date today's date, with naming a date-and-time stamp (names that don't repeat); empty adds the
        /// empty expression and counter the page index of the input.
        /// </summary>
        public static System.Collections.ObjectModel.ObservableCollection<ExpressionSample> AddExpressions(this System.Collections.ObjectModel.ObservableCollection<ExpressionSample> samples,
            bool empty, bool system, bool date, bool naming = false, bool counter = false)
        {
            samples = samples ?? new System.Collections.ObjectModel.ObservableCollection<ExpressionSample>();
            if (empty) samples.Add(new ExpressionSample("", ""));
            if (system)
            {
                samples.Add(new ExpressionSample("UserName", "System.UserName"));
                samples.Add(new ExpressionSample("ProjectName", "System.ProjectName"));
            }
            if (date) samples.Add(new ExpressionSample("Date", "String(Now, \"yyyy-MM-dd\")"));
            if (naming) samples.Add(new ExpressionSample("DateTime", "String(Now, \"yyyyMMdd_HHmmss\")"));
            if (counter) samples.Add(new ExpressionSample("PageIndex", "Page.Index"));
            return samples;
        }
    }
}
