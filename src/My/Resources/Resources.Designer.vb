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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SellaVia.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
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
        
        '''<summary>
        '''  Looks up a localized string similar to All Files (*.*)|*.*.
        '''</summary>
        Friend ReadOnly Property AllFiles() As String
            Get
                Return ResourceManager.GetString("AllFiles", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to An open bracket was not closed properly.
        '''</summary>
        Friend ReadOnly Property AnOpenBracketWasNotClosedProperly() As String
            Get
                Return ResourceManager.GetString("AnOpenBracketWasNotClosedProperly", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to DATE.
        '''</summary>
        Friend ReadOnly Property DateText() As String
            Get
                Return ResourceManager.GetString("DateText", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Development.
        '''</summary>
        Friend ReadOnly Property Development() As String
            Get
                Return ResourceManager.GetString("Development", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to DALNONO Company.
        '''</summary>
        Friend ReadOnly Property DALNONOCompany() As String
            Get
                Return ResourceManager.GetString("DALNONOCompany", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Is Error.
        '''</summary>
        Friend ReadOnly Property IsError() As String
            Get
                Return ResourceManager.GetString("IsError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Unable to find a suitable email client software..
        '''</summary>
        Friend ReadOnly Property Msg_NoEmailClient_0() As String
            Get
                Return ResourceManager.GetString("Msg_NoEmailClient_0", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The file has not been saved..
        '''</summary>
        Friend ReadOnly Property Msg_NoEmailClient_1() As String
            Get
                Return ResourceManager.GetString("Msg_NoEmailClient_1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Should it be saved both in XML as HTM (Both formats are relevant for E-Mail)?.
        '''</summary>
        Friend ReadOnly Property Msg_NoEmailClient_2() As String
            Get
                Return ResourceManager.GetString("Msg_NoEmailClient_2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The file has been saved..
        '''</summary>
        Friend ReadOnly Property Msg_NoEmailClient_3() As String
            Get
                Return ResourceManager.GetString("Msg_NoEmailClient_3", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The number of parameters does not comply with the provision of the function.
        '''</summary>
        Friend ReadOnly Property NumberOfParametersDoesNotComplyWithTheProvisionOfTheFunction() As String
            Get
                Return ResourceManager.GetString("NumberOfParametersDoesNotComplyWithTheProvisionOfTheFunction", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Only SellaVia function objects can be compared/sorted.
        '''</summary>
        Friend ReadOnly Property OnlySellaViaFunctionObjectsCanBeComparedSorted() As String
            Get
                Return ResourceManager.GetString("OnlySellaViaFunctionObjectsCanBeComparedSorted", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pos.
        '''</summary>
        Friend ReadOnly Property Pos() As String
            Get
                Return ResourceManager.GetString("Pos", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to "Priority" for operators can not be less than 1.
        '''</summary>
        Friend ReadOnly Property PriorityForOperatorsCanNotBeLessThan1() As String
            Get
                Return ResourceManager.GetString("PriorityForOperatorsCanNotBeLessThan1", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Project.
        '''</summary>
        Friend ReadOnly Property ProNr() As String
            Get
                Return ResourceManager.GetString("ProNr", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save.
        '''</summary>
        Friend ReadOnly Property Save() As String
            Get
                Return ResourceManager.GetString("Save", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save changes.
        '''</summary>
        Friend ReadOnly Property SaveChanges() As String
            Get
                Return ResourceManager.GetString("SaveChanges", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Several parameters clip, but no function name was sovrapposti.
        '''</summary>
        Friend ReadOnly Property SeveralParametersClipButNoFunctionName() As String
            Get
                Return ResourceManager.GetString("SeveralParametersClipButNoFunctionName", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Side.
        '''</summary>
        Friend ReadOnly Property Side() As String
            Get
                Return ResourceManager.GetString("Side", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The function name was not found.
        '''</summary>
        Friend ReadOnly Property TheFunctionNameWasNotFound() As String
            Get
                Return ResourceManager.GetString("TheFunctionNameWasNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Too many STAPLE to sign.
        '''</summary>
        Friend ReadOnly Property TooManyStapleToSign() As String
            Get
                Return ResourceManager.GetString("TooManyStapleToSign", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
