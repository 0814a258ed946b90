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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("TeldaRia.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized string: the CREATE TABLE statement of aop.
        '''</summary>
        Friend ReadOnly Property aop_sql() As String
            Get
                Return ResourceManager.GetString("aop_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of attorneyinfo.
        '''</summary>
        Friend ReadOnly Property attorneyinfo_sql() As String
            Get
                Return ResourceManager.GetString("attorneyinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of bodycodes.
        '''</summary>
        Friend ReadOnly Property bodycodes_sql() As String
            Get
                Return ResourceManager.GetString("bodycodes_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of casefilenumbers.
        '''</summary>
        Friend ReadOnly Property casefilenumbers_sql() As String
            Get
                Return ResourceManager.GetString("casefilenumbers_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of caseinfo.
        '''</summary>
        Friend ReadOnly Property caseinfo_sql() As String
            Get
                Return ResourceManager.GetString("caseinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of childinfo.
        '''</summary>
        Friend ReadOnly Property childinfo_sql() As String
            Get
                Return ResourceManager.GetString("childinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of clientinfo.
        '''</summary>
        Friend ReadOnly Property clientinfo_sql() As String
            Get
                Return ResourceManager.GetString("clientinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of consultationdata.
        '''</summary>
        Friend ReadOnly Property consultationdata_sql() As String
            Get
                Return ResourceManager.GetString("consultationdata_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of corporateinfo.
        '''</summary>
        Friend ReadOnly Property corporateinfo_sql() As String
            Get
                Return ResourceManager.GetString("corporateinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of corporateparties.
        '''</summary>
        Friend ReadOnly Property corporateparties_sql() As String
            Get
                Return ResourceManager.GetString("corporateparties_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of crattorneys.
        '''</summary>
        Friend ReadOnly Property crattorneys_sql() As String
            Get
                Return ResourceManager.GetString("crattorneys_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of crpeople.
        '''</summary>
        Friend ReadOnly Property crpeople_sql() As String
            Get
                Return ResourceManager.GetString("crpeople_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of dbversion.
        '''</summary>
        Friend ReadOnly Property dbversion_sql() As String
            Get
                Return ResourceManager.GetString("dbversion_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of diainfo.
        '''</summary>
        Friend ReadOnly Property diainfo_sql() As String
            Get
                Return ResourceManager.GetString("diainfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of documentinfo.
        '''</summary>
        Friend ReadOnly Property documentinfo_sql() As String
            Get
                Return ResourceManager.GetString("documentinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of employeeinfo.
        '''</summary>
        Friend ReadOnly Property employeeinfo_sql() As String
            Get
                Return ResourceManager.GetString("employeeinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of employerinfo.
        '''</summary>
        Friend ReadOnly Property employerinfo_sql() As String
            Get
                Return ResourceManager.GetString("employerinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of firminfo.
        '''</summary>
        Friend ReadOnly Property firminfo_sql() As String
            Get
                Return ResourceManager.GetString("firminfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of glattorneyinfo.
        '''</summary>
        Friend ReadOnly Property glattorneyinfo_sql() As String
            Get
                Return ResourceManager.GetString("glattorneyinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of glpeople.
        '''</summary>
        Friend ReadOnly Property glpeople_sql() As String
            Get
                Return ResourceManager.GetString("glpeople_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of ijinfo.
        '''</summary>
        Friend ReadOnly Property ijinfo_sql() As String
            Get
                Return ResourceManager.GetString("ijinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of industrycodes.
        '''</summary>
        Friend ReadOnly Property industrycodes_sql() As String
            Get
                Return ResourceManager.GetString("industrycodes_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of injurycodes.
        '''</summary>
        Friend ReadOnly Property injurycodes_sql() As String
            Get
                Return ResourceManager.GetString("injurycodes_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of insurerinfo.
        '''</summary>
        Friend ReadOnly Property insurerinfo_sql() As String
            Get
                Return ResourceManager.GetString("insurerinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of mtinfo.
        '''</summary>
        Friend ReadOnly Property mtinfo_sql() As String
            Get
                Return ResourceManager.GetString("mtinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of opposingcounselinfo.
        '''</summary>
        Friend ReadOnly Property opposingcounselinfo_sql() As String
            Get
                Return ResourceManager.GetString("opposingcounselinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of pattorneyinfo.
        '''</summary>
        Friend ReadOnly Property pattorneyinfo_sql() As String
            Get
                Return ResourceManager.GetString("pattorneyinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of piattorneyinfo.
        '''</summary>
        Friend ReadOnly Property piattorneyinfo_sql() As String
            Get
                Return ResourceManager.GetString("piattorneyinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of pipeople.
        '''</summary>
        Friend ReadOnly Property pipeople_sql() As String
            Get
                Return ResourceManager.GetString("pipeople_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of ppeople.
        '''</summary>
        Friend ReadOnly Property ppeople_sql() As String
            Get
                Return ResourceManager.GetString("ppeople_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of reattorneyinfo.
        '''</summary>
        Friend ReadOnly Property reattorneyinfo_sql() As String
            Get
                Return ResourceManager.GetString("reattorneyinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of redeed.
        '''</summary>
        Friend ReadOnly Property redeed_sql() As String
            Get
                Return ResourceManager.GetString("redeed_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of reinfo.
        '''</summary>
        Friend ReadOnly Property reinfo_sql() As String
            Get
                Return ResourceManager.GetString("reinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of remoney.
        '''</summary>
        Friend ReadOnly Property remoney_sql() As String
            Get
                Return ResourceManager.GetString("remoney_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of repeople.
        '''</summary>
        Friend ReadOnly Property repeople_sql() As String
            Get
                Return ResourceManager.GetString("repeople_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of savedinfo.
        '''</summary>
        Friend ReadOnly Property savedinfo_sql() As String
            Get
                Return ResourceManager.GetString("savedinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of states.
        '''</summary>
        Friend ReadOnly Property states_sql() As String
            Get
                Return ResourceManager.GetString("states_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of tpiinfo.
        '''</summary>
        Friend ReadOnly Property tpiinfo_sql() As String
            Get
                Return ResourceManager.GetString("tpiinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of tpinfo.
        '''</summary>
        Friend ReadOnly Property tpinfo_sql() As String
            Get
                Return ResourceManager.GetString("tpinfo_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of usertemplates.
        '''</summary>
        Friend ReadOnly Property usertemplates_sql() As String
            Get
                Return ResourceManager.GetString("usertemplates_sql", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string: the CREATE TABLE statement of vrinfo.
        '''</summary>
        Friend ReadOnly Property vrinfo_sql() As String
            Get
                Return ResourceManager.GetString("vrinfo_sql", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
