// Stand-in for WPF's PresentationFramework (System.Windows.Controls.ValidationRule, ValidationResult) at run time under Mono.
using System.Globalization;

namespace System.Windows.Controls
{
    public abstract class ValidationRule
    {
        protected ValidationRule() { }
        public abstract ValidationResult Validate(object value, CultureInfo cultureInfo);
    }

    /// <summary>
    /// Results compare by reference in this stub, unlike WPF, whose ValidationResult overrides
    /// Equals and the == and != operators to compare IsValid and ErrorContent.
    /// </summary>
    public class ValidationResult
    {
        public ValidationResult(bool isValid, object errorContent) { IsValid = isValid; ErrorContent = errorContent; }
        public bool IsValid { get; }
        public object ErrorContent { get; }
        public static ValidationResult ValidResult { get; } = new ValidationResult(true, null);
    }
}
