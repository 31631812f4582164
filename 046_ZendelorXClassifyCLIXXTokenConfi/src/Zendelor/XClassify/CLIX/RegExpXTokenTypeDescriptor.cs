/*
 * Describes a regular-expression token type whose metadata properties all return constants, and
 * hands out the single RegExpXTokenDescriptor that its constructor creates.
 */
using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX {
  public class RegExpXTokenTypeDescriptor : IXTokenTypeDescriptor {
    private RegExpXTokenDescriptor _xtDescriptor;

    public string Name {
      get { return "RegExp"; }
    }

    public string DisplayName {
      get { return "Regular expression  XToken engine"; }
    }

    public Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeInputDataTypes InputDataTypes {
      get { return XTokenTypeInputDataTypes.Freetext; }
    }

    public int Complexity {
      get { return 200; }
    }

    public Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeBehaviourOptions BehaviourOptions {
      get { return XTokenTypeBehaviourOptions.None; }
    }

    public Zendelor.XClassify.CLIX.Config.XToken.XTokenTypeDesignOptions DesignOptions {
      get { return XTokenTypeDesignOptions.Configurable; }
    }

    /// <summary>
    /// Returns the same instance on every call; it is created once per type descriptor.
    /// </summary>
    public IXTokenDescriptor GetXTokenDescriptor() {
      return _xtDescriptor;
    }

    public object GetConfigurationDialog() {
      throw new System.Exception("The method or operation is not implemented.");
    }

    public RegExpXTokenTypeDescriptor() {
      _xtDescriptor = new RegExpXTokenDescriptor();
    }
  }

  /// <summary>
  /// Every property returns a constant: the name matches the type descriptor's, the design option
  /// is configurable, and matching covers a single region.
  /// </summary>
  public class RegExpXTokenDescriptor : IXTokenDescriptor {
    public string Name {
      get { return "RegExp"; }
    }

    public Zendelor.XClassify.CLIX.Config.XToken.XTokenDesignOptions DesignOptions {
      get { return XTokenDesignOptions.Configurable; }
    }

    public Zendelor.XClassify.CLIX.Config.XToken.XTokenMatchOptions MatchOptions {
      get { return XTokenMatchOptions.SingleRegion; }
    }
  }
}
