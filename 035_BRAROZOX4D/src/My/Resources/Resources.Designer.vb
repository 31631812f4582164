Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("BRAROZO.X4D.SPAP.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's UICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property SPAPintABN() As String
            Get
                Return ResourceManager.GetString("SPAPintABN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintAmount() As String
            Get
                Return ResourceManager.GetString("SPAPintAmount", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintCountrySpecificCode() As String
            Get
                Return ResourceManager.GetString("SPAPintCountrySpecificCode", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintCreditorDefault() As String
            Get
                Return ResourceManager.GetString("SPAPintCreditorDefault", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintCurrency() As String
            Get
                Return ResourceManager.GetString("SPAPintCurrency", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintDocType() As String
            Get
                Return ResourceManager.GetString("SPAPintDocType", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintESR() As String
            Get
                Return ResourceManager.GetString("SPAPintESR", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintIBAN() As String
            Get
                Return ResourceManager.GetString("SPAPintIBAN", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintKID() As String
            Get
                Return ResourceManager.GetString("SPAPintKID", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintNZGSTNumber() As String
            Get
                Return ResourceManager.GetString("SPAPintNZGSTNumber", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintOwnVAT() As String
            Get
                Return ResourceManager.GetString("SPAPintOwnVAT", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintSalesTaxId() As String
            Get
                Return ResourceManager.GetString("SPAPintSalesTaxId", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintServiceDateKey() As String
            Get
                Return ResourceManager.GetString("SPAPintServiceDateKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintSIRET() As String
            Get
                Return ResourceManager.GetString("SPAPintSIRET", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintTaxNumber() As String
            Get
                Return ResourceManager.GetString("SPAPintTaxNumber", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPAPintValutaAnchor() As String
            Get
                Return ResourceManager.GetString("SPAPintValutaAnchor", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
