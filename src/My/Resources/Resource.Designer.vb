Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Resource
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New()
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("BridaTia.Resource", GetType(Resource).Assembly)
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
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property AddComputer() As String
            Get
                Return ResourceManager.GetString("AddComputer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddDataSource() As String
            Get
                Return ResourceManager.GetString("AddDataSource", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddDb() As String
            Get
                Return ResourceManager.GetString("AddDb", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddUnvalidatedComputerQuestion() As String
            Get
                Return ResourceManager.GetString("AddUnvalidatedComputerQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddUserToAllRolesQuestion() As String
            Get
                Return ResourceManager.GetString("AddUserToAllRolesQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AddUserToAllRolesTitle() As String
            Get
                Return ResourceManager.GetString("AddUserToAllRolesTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AppListNodeTitle() As String
            Get
                Return ResourceManager.GetString("AppListNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AppManagementNodeTitle() As String
            Get
                Return ResourceManager.GetString("AppManagementNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property AppNodeTitle() As String
            Get
                Return ResourceManager.GetString("AppNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BackupLog() As String
            Get
                Return ResourceManager.GetString("BackupLog", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BackupQuestion() As String
            Get
                Return ResourceManager.GetString("BackupQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BatchContinuityError() As String
            Get
                Return ResourceManager.GetString("BatchContinuityError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BatchContinuityErrorSolved() As String
            Get
                Return ResourceManager.GetString("BatchContinuityErrorSolved", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BatchContinuityProblemUnSolved() As String
            Get
                Return ResourceManager.GetString("BatchContinuityProblemUnSolved", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BatchDownloading() As String
            Get
                Return ResourceManager.GetString("BatchDownloading", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BatchImportError1() As String
            Get
                Return ResourceManager.GetString("BatchImportError1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BatchImportError2() As String
            Get
                Return ResourceManager.GetString("BatchImportError2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnAdd() As String
            Get
                Return ResourceManager.GetString("BtnAdd", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnChangePassword() As String
            Get
                Return ResourceManager.GetString("BtnChangePassword", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnCheckNewVersion() As String
            Get
                Return ResourceManager.GetString("BtnCheckNewVersion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnDelete() As String
            Get
                Return ResourceManager.GetString("BtnDelete", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnDisable() As String
            Get
                Return ResourceManager.GetString("BtnDisable", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnEditDescription() As String
            Get
                Return ResourceManager.GetString("BtnEditDescription", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnRename() As String
            Get
                Return ResourceManager.GetString("BtnRename", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnSaveSetting() As String
            Get
                Return ResourceManager.GetString("BtnSaveSetting", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BtnUpdateLicence() As String
            Get
                Return ResourceManager.GetString("BtnUpdateLicence", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_1() As String
            Get
                Return ResourceManager.GetString("Cfg_1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_1_1() As String
            Get
                Return ResourceManager.GetString("Cfg_1_1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_1_1_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_1_1_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_1_2() As String
            Get
                Return ResourceManager.GetString("Cfg_1_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_1_2_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_1_2_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_1_3() As String
            Get
                Return ResourceManager.GetString("Cfg_1_3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_1_3_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_1_3_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_1_4() As String
            Get
                Return ResourceManager.GetString("Cfg_1_4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2() As String
            Get
                Return ResourceManager.GetString("Cfg_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_1() As String
            Get
                Return ResourceManager.GetString("Cfg_2_1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_1_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_2_1_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_2() As String
            Get
                Return ResourceManager.GetString("Cfg_2_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_2_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_2_2_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_3() As String
            Get
                Return ResourceManager.GetString("Cfg_2_3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_3_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_2_3_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_4() As String
            Get
                Return ResourceManager.GetString("Cfg_2_4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_4_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_2_4_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_5() As String
            Get
                Return ResourceManager.GetString("Cfg_2_5", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_6() As String
            Get
                Return ResourceManager.GetString("Cfg_2_6", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_6_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_2_6_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_7() As String
            Get
                Return ResourceManager.GetString("Cfg_2_7", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_7_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_2_7_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_8() As String
            Get
                Return ResourceManager.GetString("Cfg_2_8", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_2_8_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_2_8_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_3() As String
            Get
                Return ResourceManager.GetString("Cfg_3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_3_1() As String
            Get
                Return ResourceManager.GetString("Cfg_3_1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_3_1_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_3_1_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_3_2() As String
            Get
                Return ResourceManager.GetString("Cfg_3_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_3_3() As String
            Get
                Return ResourceManager.GetString("Cfg_3_3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_3_3_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_3_3_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4() As String
            Get
                Return ResourceManager.GetString("Cfg_4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_1() As String
            Get
                Return ResourceManager.GetString("Cfg_4_1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_1_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_4_1_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_2() As String
            Get
                Return ResourceManager.GetString("Cfg_4_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_2_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_4_2_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_3() As String
            Get
                Return ResourceManager.GetString("Cfg_4_3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_3_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_4_3_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_4() As String
            Get
                Return ResourceManager.GetString("Cfg_4_4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_4_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_4_4_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_5() As String
            Get
                Return ResourceManager.GetString("Cfg_4_5", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_5_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_4_5_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_6() As String
            Get
                Return ResourceManager.GetString("Cfg_4_6", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_6_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_4_6_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_7() As String
            Get
                Return ResourceManager.GetString("Cfg_4_7", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_7_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_4_7_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_8() As String
            Get
                Return ResourceManager.GetString("Cfg_4_8", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_4_8_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_4_8_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5() As String
            Get
                Return ResourceManager.GetString("Cfg_5", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_1() As String
            Get
                Return ResourceManager.GetString("Cfg_5_1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_1_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_5_1_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_2() As String
            Get
                Return ResourceManager.GetString("Cfg_5_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_2_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_5_2_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_3() As String
            Get
                Return ResourceManager.GetString("Cfg_5_3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_3_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_5_3_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_4() As String
            Get
                Return ResourceManager.GetString("Cfg_5_4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_4_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_5_4_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_5() As String
            Get
                Return ResourceManager.GetString("Cfg_5_5", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_6() As String
            Get
                Return ResourceManager.GetString("Cfg_5_6", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_6_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_5_6_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_7() As String
            Get
                Return ResourceManager.GetString("Cfg_5_7", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_7_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_5_7_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_8() As String
            Get
                Return ResourceManager.GetString("Cfg_5_8", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_5_8_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_5_8_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_6() As String
            Get
                Return ResourceManager.GetString("Cfg_6", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_6_1() As String
            Get
                Return ResourceManager.GetString("Cfg_6_1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_6_1_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_6_1_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_6_2() As String
            Get
                Return ResourceManager.GetString("Cfg_6_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_6_2_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_6_2_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_6_3() As String
            Get
                Return ResourceManager.GetString("Cfg_6_3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_6_4() As String
            Get
                Return ResourceManager.GetString("Cfg_6_4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7() As String
            Get
                Return ResourceManager.GetString("Cfg_7", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_1() As String
            Get
                Return ResourceManager.GetString("Cfg_7_1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_2() As String
            Get
                Return ResourceManager.GetString("Cfg_7_2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_3() As String
            Get
                Return ResourceManager.GetString("Cfg_7_3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_4() As String
            Get
                Return ResourceManager.GetString("Cfg_7_4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_4_desc() As String
            Get
                Return ResourceManager.GetString("Cfg_7_4_desc", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_bottom() As String
            Get
                Return ResourceManager.GetString("Cfg_7_bottom", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_Confirm() As String
            Get
                Return ResourceManager.GetString("Cfg_7_Confirm", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_No() As String
            Get
                Return ResourceManager.GetString("Cfg_7_No", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_top() As String
            Get
                Return ResourceManager.GetString("Cfg_7_top", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Cfg_7_Yes() As String
            Get
                Return ResourceManager.GetString("Cfg_7_Yes", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CheckSumCalculation() As String
            Get
                Return ResourceManager.GetString("CheckSumCalculation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CheckSumCalculationError() As String
            Get
                Return ResourceManager.GetString("CheckSumCalculationError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CheckSumVersionNotFound() As String
            Get
                Return ResourceManager.GetString("CheckSumVersionNotFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColApplication() As String
            Get
                Return ResourceManager.GetString("ColApplication", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColCount() As String
            Get
                Return ResourceManager.GetString("ColCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColExpirationDate() As String
            Get
                Return ResourceManager.GetString("ColExpirationDate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColModule() As String
            Get
                Return ResourceManager.GetString("ColModule", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnBatch() As String
            Get
                Return ResourceManager.GetString("ColumnBatch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnClient() As String
            Get
                Return ResourceManager.GetString("ColumnClient", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnCode() As String
            Get
                Return ResourceManager.GetString("ColumnCode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnCompressed() As String
            Get
                Return ResourceManager.GetString("ColumnCompressed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnComputer() As String
            Get
                Return ResourceManager.GetString("ColumnComputer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnData() As String
            Get
                Return ResourceManager.GetString("ColumnData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnDateReceived() As String
            Get
                Return ResourceManager.GetString("ColumnDateReceived", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnDescription() As String
            Get
                Return ResourceManager.GetString("ColumnDescription", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnId() As String
            Get
                Return ResourceManager.GetString("ColumnId", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnLastBatch() As String
            Get
                Return ResourceManager.GetString("ColumnLastBatch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnLastEvent() As String
            Get
                Return ResourceManager.GetString("ColumnLastEvent", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnLastLogin() As String
            Get
                Return ResourceManager.GetString("ColumnLastLogin", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnLastRow() As String
            Get
                Return ResourceManager.GetString("ColumnLastRow", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnLastUser() As String
            Get
                Return ResourceManager.GetString("ColumnLastUser", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnLog() As String
            Get
                Return ResourceManager.GetString("ColumnLog", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnName() As String
            Get
                Return ResourceManager.GetString("ColumnName", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnName2() As String
            Get
                Return ResourceManager.GetString("ColumnName2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnProhibition() As String
            Get
                Return ResourceManager.GetString("ColumnProhibition", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnRecipient() As String
            Get
                Return ResourceManager.GetString("ColumnRecipient", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnSender() As String
            Get
                Return ResourceManager.GetString("ColumnSender", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnSent() As String
            Get
                Return ResourceManager.GetString("ColumnSent", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnSite() As String
            Get
                Return ResourceManager.GetString("ColumnSite", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnSiteID() As String
            Get
                Return ResourceManager.GetString("ColumnSiteID", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnSize() As String
            Get
                Return ResourceManager.GetString("ColumnSize", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnUser() As String
            Get
                Return ResourceManager.GetString("ColumnUser", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColumnVersion() As String
            Get
                Return ResourceManager.GetString("ColumnVersion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ColUsedCount() As String
            Get
                Return ResourceManager.GetString("ColUsedCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ComputerList() As String
            Get
                Return ResourceManager.GetString("ComputerList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ComputerManagementNodeTitle() As String
            Get
                Return ResourceManager.GetString("ComputerManagementNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ComputerName() As String
            Get
                Return ResourceManager.GetString("ComputerName", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ComputerSerialNumber() As String
            Get
                Return ResourceManager.GetString("ComputerSerialNumber", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ComputerSerialNumberMsg1() As String
            Get
                Return ResourceManager.GetString("ComputerSerialNumberMsg1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ComputerSerialNumberMsg2() As String
            Get
                Return ResourceManager.GetString("ComputerSerialNumberMsg2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ConfigNodeTitle() As String
            Get
                Return ResourceManager.GetString("ConfigNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ConnectionFailed() As String
            Get
                Return ResourceManager.GetString("ConnectionFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CopyrightDalroria() As String
            Get
                Return ResourceManager.GetString("CopyrightDalroria", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CopyrightRalvorio() As String
            Get
                Return ResourceManager.GetString("CopyrightRalvorio", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CreateDataBatch() As String
            Get
                Return ResourceManager.GetString("CreateDataBatch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CustomScriptQuestion() As String
            Get
                Return ResourceManager.GetString("CustomScriptQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property CustomScriptTitle() As String
            Get
                Return ResourceManager.GetString("CustomScriptTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Database() As String
            Get
                Return ResourceManager.GetString("Database", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DbListOfApp() As String
            Get
                Return ResourceManager.GetString("DbListOfApp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeleteComputerQuestion() As String
            Get
                Return ResourceManager.GetString("DeleteComputerQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeleteComputerTitle() As String
            Get
                Return ResourceManager.GetString("DeleteComputerTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeleteDb() As String
            Get
                Return ResourceManager.GetString("DeleteDb", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeleteDbWarning() As String
            Get
                Return ResourceManager.GetString("DeleteDbWarning", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeleteUserQuestion() As String
            Get
                Return ResourceManager.GetString("DeleteUserQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeleteUserTitle() As String
            Get
                Return ResourceManager.GetString("DeleteUserTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeletingDbQuestion() As String
            Get
                Return ResourceManager.GetString("DeletingDbQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DeletingDbTitle() As String
            Get
                Return ResourceManager.GetString("DeletingDbTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FileOvewriteQuestion() As String
            Get
                Return ResourceManager.GetString("FileOvewriteQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property FilesNotFoundError() As String
            Get
                Return ResourceManager.GetString("FilesNotFoundError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ForceInsert() As String
            Get
                Return ResourceManager.GetString("ForceInsert", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HistoriNodeTitle() As String
            Get
                Return ResourceManager.GetString("HistoriNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property History() As String
            Get
                Return ResourceManager.GetString("History", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property InstallLicencesQuestion() As String
            Get
                Return ResourceManager.GetString("InstallLicencesQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property JoinBatches() As String
            Get
                Return ResourceManager.GetString("JoinBatches", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LblDisablingTriggers() As String
            Get
                Return ResourceManager.GetString("LblDisablingTriggers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LblLicences() As String
            Get
                Return ResourceManager.GetString("LblLicences", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LblListOfHistory() As String
            Get
                Return ResourceManager.GetString("LblListOfHistory", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LblSetup() As String
            Get
                Return ResourceManager.GetString("LblSetup", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LblStart() As String
            Get
                Return ResourceManager.GetString("LblStart", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LblUsersList() As String
            Get
                Return ResourceManager.GetString("LblUsersList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LicenceCountErrror() As String
            Get
                Return ResourceManager.GetString("LicenceCountErrror", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LicenceNodeTitle() As String
            Get
                Return ResourceManager.GetString("LicenceNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LngListOfApp() As String
            Get
                Return ResourceManager.GetString("LngListOfApp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LngNodeTitle() As String
            Get
                Return ResourceManager.GetString("LngNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LoadData() As String
            Get
                Return ResourceManager.GetString("LoadData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LodDeleted() As String
            Get
                Return ResourceManager.GetString("LodDeleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogAddLngToApp() As String
            Get
                Return ResourceManager.GetString("LogAddLngToApp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogAlreadyExists() As String
            Get
                Return ResourceManager.GetString("LogAlreadyExists", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogAppFilesDownload() As String
            Get
                Return ResourceManager.GetString("LogAppFilesDownload", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogApplicationFolderMissing() As String
            Get
                Return ResourceManager.GetString("LogApplicationFolderMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogAppUpdateSucceeded() As String
            Get
                Return ResourceManager.GetString("LogAppUpdateSucceeded", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBackupFileNotFound() As String
            Get
                Return ResourceManager.GetString("LogBackupFileNotFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBackupSave() As String
            Get
                Return ResourceManager.GetString("LogBackupSave", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property logBatchCommandListGenerating() As String
            Get
                Return ResourceManager.GetString("logBatchCommandListGenerating", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchCompleted() As String
            Get
                Return ResourceManager.GetString("LogBatchCompleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchContinuityTest() As String
            Get
                Return ResourceManager.GetString("LogBatchContinuityTest", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchCreateFile() As String
            Get
                Return ResourceManager.GetString("LogBatchCreateFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchCreating() As String
            Get
                Return ResourceManager.GetString("LogBatchCreating", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchFileBathDataMissing() As String
            Get
                Return ResourceManager.GetString("LogBatchFileBathDataMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchFileDataMissing() As String
            Get
                Return ResourceManager.GetString("LogBatchFileDataMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchFilesDownload() As String
            Get
                Return ResourceManager.GetString("LogBatchFilesDownload", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchFirstRow() As String
            Get
                Return ResourceManager.GetString("LogBatchFirstRow", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchGeneratingDataRows() As String
            Get
                Return ResourceManager.GetString("LogBatchGeneratingDataRows", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchImport() As String
            Get
                Return ResourceManager.GetString("LogBatchImport", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchLastRow() As String
            Get
                Return ResourceManager.GetString("LogBatchLastRow", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property logBatchNumber() As String
            Get
                Return ResourceManager.GetString("logBatchNumber", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBatchRowsCount() As String
            Get
                Return ResourceManager.GetString("LogBatchRowsCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBathDataProccessing() As String
            Get
                Return ResourceManager.GetString("LogBathDataProccessing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBathFileMissingItem() As String
            Get
                Return ResourceManager.GetString("LogBathFileMissingItem", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogBathHeaderProcessing() As String
            Get
                Return ResourceManager.GetString("LogBathHeaderProcessing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCheckForLastBatchParamaters() As String
            Get
                Return ResourceManager.GetString("LogCheckForLastBatchParamaters", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCheckForNewBatchParameters() As String
            Get
                Return ResourceManager.GetString("LogCheckForNewBatchParameters", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCheckingBackupFile() As String
            Get
                Return ResourceManager.GetString("LogCheckingBackupFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCheckSumValidation() As String
            Get
                Return ResourceManager.GetString("LogCheckSumValidation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCheckSumValidationError() As String
            Get
                Return ResourceManager.GetString("LogCheckSumValidationError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCommandNotFoundException() As String
            Get
                Return ResourceManager.GetString("LogCommandNotFoundException", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCompleted() As String
            Get
                Return ResourceManager.GetString("LogCompleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCompletedWithBatchesCount() As String
            Get
                Return ResourceManager.GetString("LogCompletedWithBatchesCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogCompletedWithNoBatches() As String
            Get
                Return ResourceManager.GetString("LogCompletedWithNoBatches", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDataBatchCreating() As String
            Get
                Return ResourceManager.GetString("LogDataBatchCreating", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDbCount() As String
            Get
                Return ResourceManager.GetString("LogDbCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDbScriptsDownload() As String
            Get
                Return ResourceManager.GetString("LogDbScriptsDownload", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDbUpdate() As String
            Get
                Return ResourceManager.GetString("LogDbUpdate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDeletedCount() As String
            Get
                Return ResourceManager.GetString("LogDeletedCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDownloading() As String
            Get
                Return ResourceManager.GetString("LogDownloading", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDownloadingData() As String
            Get
                Return ResourceManager.GetString("LogDownloadingData", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDownloadingMissing() As String
            Get
                Return ResourceManager.GetString("LogDownloadingMissing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDownloadingNew() As String
            Get
                Return ResourceManager.GetString("LogDownloadingNew", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogDownloadUpdateFile() As String
            Get
                Return ResourceManager.GetString("LogDownloadUpdateFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogEnablingTriggers() As String
            Get
                Return ResourceManager.GetString("LogEnablingTriggers", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogFailed() As String
            Get
                Return ResourceManager.GetString("LogFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogFileListManualSelection() As String
            Get
                Return ResourceManager.GetString("LogFileListManualSelection", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogFileListPreparing() As String
            Get
                Return ResourceManager.GetString("LogFileListPreparing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogFilesCount() As String
            Get
                Return ResourceManager.GetString("LogFilesCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogFilesUpdate() As String
            Get
                Return ResourceManager.GetString("LogFilesUpdate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogFinalizing() As String
            Get
                Return ResourceManager.GetString("LogFinalizing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogFirstRowError() As String
            Get
                Return ResourceManager.GetString("LogFirstRowError", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogInterupted() As String
            Get
                Return ResourceManager.GetString("LogInterupted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogLanguageUpdate() As String
            Get
                Return ResourceManager.GetString("LogLanguageUpdate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogLicenceFileBadFormat() As String
            Get
                Return ResourceManager.GetString("LogLicenceFileBadFormat", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogLicenceFileDownloading() As String
            Get
                Return ResourceManager.GetString("LogLicenceFileDownloading", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogLicenceUpdateFailed() As String
            Get
                Return ResourceManager.GetString("LogLicenceUpdateFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogLicenceUpdateSucceeded() As String
            Get
                Return ResourceManager.GetString("LogLicenceUpdateSucceeded", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogLngFilesDownload() As String
            Get
                Return ResourceManager.GetString("LogLngFilesDownload", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogLngOfAppUpdated() As String
            Get
                Return ResourceManager.GetString("LogLngOfAppUpdated", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogMissingTemplateFolder() As String
            Get
                Return ResourceManager.GetString("LogMissingTemplateFolder", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogNewCount() As String
            Get
                Return ResourceManager.GetString("LogNewCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogNewVersionTesting() As String
            Get
                Return ResourceManager.GetString("LogNewVersionTesting", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogNewVersionTestingFailed() As String
            Get
                Return ResourceManager.GetString("LogNewVersionTestingFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogNoDataForBatch() As String
            Get
                Return ResourceManager.GetString("LogNoDataForBatch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogOpenening() As String
            Get
                Return ResourceManager.GetString("LogOpenening", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogProccessingCommands() As String
            Get
                Return ResourceManager.GetString("LogProccessingCommands", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogProcessingRows() As String
            Get
                Return ResourceManager.GetString("LogProcessingRows", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogReadingFileList() As String
            Get
                Return ResourceManager.GetString("LogReadingFileList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogRestart() As String
            Get
                Return ResourceManager.GetString("LogRestart", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogRestoreDb() As String
            Get
                Return ResourceManager.GetString("LogRestoreDb", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogSavaBatchesList() As String
            Get
                Return ResourceManager.GetString("LogSavaBatchesList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogSaveInstalation() As String
            Get
                Return ResourceManager.GetString("LogSaveInstalation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogSaving() As String
            Get
                Return ResourceManager.GetString("LogSaving", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogSelectBackupFile() As String
            Get
                Return ResourceManager.GetString("LogSelectBackupFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogSkipped() As String
            Get
                Return ResourceManager.GetString("LogSkipped", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogSumarize() As String
            Get
                Return ResourceManager.GetString("LogSumarize", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogSwitchDbToMultiUserMode() As String
            Get
                Return ResourceManager.GetString("LogSwitchDbToMultiUserMode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogSwitchDbToSingleUserMode() As String
            Get
                Return ResourceManager.GetString("LogSwitchDbToSingleUserMode", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogTemplateDeleting() As String
            Get
                Return ResourceManager.GetString("LogTemplateDeleting", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogTemplateDownloading() As String
            Get
                Return ResourceManager.GetString("LogTemplateDownloading", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogTemplateReristration() As String
            Get
                Return ResourceManager.GetString("LogTemplateReristration", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogTemplatesCount() As String
            Get
                Return ResourceManager.GetString("LogTemplatesCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogTemplatesUpdate() As String
            Get
                Return ResourceManager.GetString("LogTemplatesUpdate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogUnableDeleted() As String
            Get
                Return ResourceManager.GetString("LogUnableDeleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogUncompressingBackupFile() As String
            Get
                Return ResourceManager.GetString("LogUncompressingBackupFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogUnexpectedBackupContent() As String
            Get
                Return ResourceManager.GetString("LogUnexpectedBackupContent", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogUpadesNotFound() As String
            Get
                Return ResourceManager.GetString("LogUpadesNotFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogUpdateCompleted() As String
            Get
                Return ResourceManager.GetString("LogUpdateCompleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogUpdated() As String
            Get
                Return ResourceManager.GetString("LogUpdated", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogUpdatedCount() As String
            Get
                Return ResourceManager.GetString("LogUpdatedCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogUpdateLicence() As String
            Get
                Return ResourceManager.GetString("LogUpdateLicence", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogWriteToBatchesList() As String
            Get
                Return ResourceManager.GetString("LogWriteToBatchesList", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Main() As String
            Get
                Return ResourceManager.GetString("Main", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ManualSend() As String
            Get
                Return ResourceManager.GetString("ManualSend", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ModuleListOfApp() As String
            Get
                Return ResourceManager.GetString("ModuleListOfApp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MsgAddComputerSerialNumber() As String
            Get
                Return ResourceManager.GetString("MsgAddComputerSerialNumber", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MsgBathesToImportCount() As String
            Get
                Return ResourceManager.GetString("MsgBathesToImportCount", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MsgConnectingWith() As String
            Get
                Return ResourceManager.GetString("MsgConnectingWith", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MsgNoDataSourceSelected() As String
            Get
                Return ResourceManager.GetString("MsgNoDataSourceSelected", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MsgNoneNewDataSources() As String
            Get
                Return ResourceManager.GetString("MsgNoneNewDataSources", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MsgUpdateFailed() As String
            Get
                Return ResourceManager.GetString("MsgUpdateFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NewLicenceFound() As String
            Get
                Return ResourceManager.GetString("NewLicenceFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NewLicenceNotFound() As String
            Get
                Return ResourceManager.GetString("NewLicenceNotFound", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NewVersionDownloading() As String
            Get
                Return ResourceManager.GetString("NewVersionDownloading", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NewVersionQuestion() As String
            Get
                Return ResourceManager.GetString("NewVersionQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PigmaticUpdate1() As String
            Get
                Return ResourceManager.GetString("PigmaticUpdate1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PigmaticUpdate2() As String
            Get
                Return ResourceManager.GetString("PigmaticUpdate2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PigmaticUpdate3() As String
            Get
                Return ResourceManager.GetString("PigmaticUpdate3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property BridaTia() As String
            Get
                Return ResourceManager.GetString("BridaTia", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DalroriaRoot() As String
            Get
                Return ResourceManager.GetString("DalroriaRoot", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Properties() As String
            Get
                Return ResourceManager.GetString("Properties", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property QuantitativeLimit() As String
            Get
                Return ResourceManager.GetString("QuantitativeLimit", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Receive() As String
            Get
                Return ResourceManager.GetString("Receive", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ReceiveReplicationNodeTitle() As String
            Get
                Return ResourceManager.GetString("ReceiveReplicationNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Replication() As String
            Get
                Return ResourceManager.GetString("Replication", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ReplicationNodeTitle() As String
            Get
                Return ResourceManager.GetString("ReplicationNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RestoreDb() As String
            Get
                Return ResourceManager.GetString("RestoreDb", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ru() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ru", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property SaveDb() As String
            Get
                Return ResourceManager.GetString("SaveDb", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Schema() As String
            Get
                Return ResourceManager.GetString("Schema", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Send() As String
            Get
                Return ResourceManager.GetString("Send", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SendDataBatch() As String
            Get
                Return ResourceManager.GetString("SendDataBatch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SendRepplicationNodeTitle() As String
            Get
                Return ResourceManager.GetString("SendRepplicationNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SharpZipLib() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("SharpZipLib", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShrinkDb() As String
            Get
                Return ResourceManager.GetString("ShrinkDb", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShrinkDbQuestion() As String
            Get
                Return ResourceManager.GetString("ShrinkDbQuestion", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShrinkDbTitle() As String
            Get
                Return ResourceManager.GetString("ShrinkDbTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SkipSiteConfirmation() As String
            Get
                Return ResourceManager.GetString("SkipSiteConfirmation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SqlDalroriaCreate() As String
            Get
                Return ResourceManager.GetString("SqlDalroriaCreate", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Style() As String
            Get
                Return ResourceManager.GetString("Style", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UdateDalroriaDatabase() As String
            Get
                Return ResourceManager.GetString("UdateDalroriaDatabase", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property uk() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("uk", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableCreateBatch() As String
            Get
                Return ResourceManager.GetString("UnableCreateBatch", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableFoundSiteIdValue() As String
            Get
                Return ResourceManager.GetString("UnableFoundSiteIdValue", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UnableOpenFile() As String
            Get
                Return ResourceManager.GetString("UnableOpenFile", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update1() As String
            Get
                Return ResourceManager.GetString("Update1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update10() As String
            Get
                Return ResourceManager.GetString("Update10", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update11() As String
            Get
                Return ResourceManager.GetString("Update11", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update12() As String
            Get
                Return ResourceManager.GetString("Update12", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update13() As String
            Get
                Return ResourceManager.GetString("Update13", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update14() As String
            Get
                Return ResourceManager.GetString("Update14", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update15() As String
            Get
                Return ResourceManager.GetString("Update15", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update2() As String
            Get
                Return ResourceManager.GetString("Update2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update3() As String
            Get
                Return ResourceManager.GetString("Update3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update4() As String
            Get
                Return ResourceManager.GetString("Update4", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update5() As String
            Get
                Return ResourceManager.GetString("Update5", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update6() As String
            Get
                Return ResourceManager.GetString("Update6", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update7() As String
            Get
                Return ResourceManager.GetString("Update7", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update8() As String
            Get
                Return ResourceManager.GetString("Update8", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Update9() As String
            Get
                Return ResourceManager.GetString("Update9", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UpdateApp() As String
            Get
                Return ResourceManager.GetString("UpdateApp", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UpdateDatabaseCompleted() As String
            Get
                Return ResourceManager.GetString("UpdateDatabaseCompleted", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UpdateDb() As String
            Get
                Return ResourceManager.GetString("UpdateDb", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UpdateDalroriaDatabaseFailed() As String
            Get
                Return ResourceManager.GetString("UpdateDalroriaDatabaseFailed", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UpdateDalroriaDatabazeCanceled() As String
            Get
                Return ResourceManager.GetString("UpdateDalroriaDatabazeCanceled", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UserListOfModule() As String
            Get
                Return ResourceManager.GetString("UserListOfModule", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UserRename() As String
            Get
                Return ResourceManager.GetString("UserRename", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property UsersNodeTitle() As String
            Get
                Return ResourceManager.GetString("UsersNodeTitle", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ValueNo() As String
            Get
                Return ResourceManager.GetString("ValueNo", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ValueYes() As String
            Get
                Return ResourceManager.GetString("ValueYes", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property WSE30() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("WSE30", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Class
End Namespace
