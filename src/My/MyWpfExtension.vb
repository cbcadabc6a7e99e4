' Exposes the project's My shortcuts for a WPF application: the running Application object, plus
' Computer, User, Log and a Windows collection, each of the last four drawn from its own provider
' field. The nested MyWindows class keeps at most one instance of each window type listed in it.
' Reading a window property builds that window on first use and caches it in a matching field.
' Assigning Nothing clears the field so the next read builds a fresh window. Construction runs
' through one shared helper that marks the window type as in progress in a per-thread table, so a
' window whose constructor reads its own My.Windows property fails at once instead of recursing.
' The whole module is compiled only when the _MyType conditional-compilation constant is not
' "Empty".
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF specific items.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' These four provider fields back Computer, User, Windows and Log. Nothing else here
        ''' touches them, and each property below only calls GetInstance, so whatever sharing and
        ''' lifetime the provider gives is exactly what callers of the property get.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Application
            Get
                ' CType on a reference that is Nothing yields Nothing, so this returns Nothing
                ' before any WPF Application exists. If Application.Current holds an object that
                ' is not of the Application type this property returns, the cast throws
                ' InvalidCastException instead.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' No Computer object is built or cached here; every read asks s_Computer again.
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information for the current Web user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                ' As with Computer, the User object comes from s_User on every read and is not
                ' stored in this module.
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns the application log.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                ' The Log object comes from s_Log on every read and is not stored in this module.
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Provides access to WPF windows added to this project.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' DebuggerHidden keeps the debugger from stepping into this getter. The window
                ' caches live inside whichever MyWindows object s_Windows returns, so they persist
                ' only as long as that object does.
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Each window property in this class follows the same pattern: a Public field holds the
        ''' cached window, the getter fills it through Create__Instance__, and the setter accepts
        ''' only Nothing (or the cached window itself).
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' Nothing in this field means no AddNote is cached. Because the field is Public,
            ''' assigning it directly changes what the getter returns without passing through the
            ''' setter's checks.
            ''' </summary>
            Public m_AddNote As AddNote

            Public Property AddNote() As AddNote
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    ' Example: on the first read m_AddNote is Nothing, so Create__Instance__
                    ' builds a new AddNote and it is stored here. On the second read the helper
                    ' hands back that same object, so this assignment leaves the field unchanged
                    ' and the same window is returned again.
                    m_AddNote = Create__Instance__(Of AddNote)(m_AddNote)
                    Return m_AddNote
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As AddNote)
                    ' The identity test runs first, so setting Nothing when nothing is cached, or
                    ' setting the cached window itself, returns without error or change.
                    If value Is m_AddNote Then
                        Return
                    End If
                    ' Any other object is rejected, even a newly constructed AddNote, because the
                    ' cache only ever holds a window the getter built.
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' This only clears the field through the ByRef parameter; the window object
                    ' itself is not closed or disposed here. The next read of AddNote builds a new
                    ' one.
                    Me.Dispose__Instance__(Of AddNote)(m_AddNote)
                End Set
            End Property

            Public m_AdminLogin As AdminLogin

            ''' <summary>
            ''' Same cache pattern as AddNote: the first read constructs an AdminLogin, later reads
            ''' return it, and assigning Nothing forces a rebuild on the next read.
            ''' </summary>
            Public Property AdminLogin() As AdminLogin
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_AdminLogin = Create__Instance__(Of AdminLogin)(m_AdminLogin)
                    Return m_AdminLogin
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As AdminLogin)
                    If value Is m_AdminLogin Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        ' Assigning a second AdminLogin object throws here because it is not the
                        ' same reference as m_AdminLogin.
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Of AdminLogin)(m_AdminLogin)
                End Set
            End Property

            Public m_docviewer As docviewer

            ''' <summary>
            ''' Uses the same lazy build and Nothing-reset pattern as the other window properties,
            ''' keyed on the docviewer type in the creation guard.
            ''' </summary>
            Public Property docviewer() As docviewer
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_docviewer = Create__Instance__(Of docviewer)(m_docviewer)
                    Return m_docviewer
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As docviewer)
                    If value Is m_docviewer Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' After this the field is Nothing, so the next read of docviewer constructs a
                    ' new instance rather than reusing the old one.
                    Me.Dispose__Instance__(Of docviewer)(m_docviewer)
                End Set
            End Property

            Public m_DownloadUpdate As DownloadUpdate

            ''' <summary>
            ''' A single DownloadUpdate is cached per MyWindows object, and reads keep returning it
            ''' until it is reset with Nothing.
            ''' </summary>
            Public Property DownloadUpdate() As DownloadUpdate
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_DownloadUpdate = Create__Instance__(Of DownloadUpdate)(m_DownloadUpdate)
                    Return m_DownloadUpdate
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As DownloadUpdate)
                    If value Is m_DownloadUpdate Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Clearing the reference here does not stop or close the previously returned
                    ' window; only this cache forgets it.
                    Me.Dispose__Instance__(Of DownloadUpdate)(m_DownloadUpdate)
                End Set
            End Property

            Public m_Kollektiv As Kollektiv

            ''' <summary>
            ''' Follows the shared pattern; the first read constructs a Kollektiv through its
            ''' parameterless constructor, which the New constraint on the helper requires.
            ''' </summary>
            Public Property Kollektiv() As Kollektiv
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_Kollektiv = Create__Instance__(Of Kollektiv)(m_Kollektiv)
                    Return m_Kollektiv
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As Kollektiv)
                    If value Is m_Kollektiv Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        ' Example: setting Kollektiv to New Kollektiv() throws ArgumentException,
                        ' since the new object is never Is-identical to the cached one.
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Of Kollektiv)(m_Kollektiv)
                End Set
            End Property

            Public m_LeggTilMonstringAnsatt As LeggTilMonstringAnsatt

            Public Property LeggTilMonstringAnsatt() As LeggTilMonstringAnsatt
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    ' If the LeggTilMonstringAnsatt constructor throws, the exception passes
                    ' through this getter and the field keeps its previous value of Nothing.
                    m_LeggTilMonstringAnsatt = Create__Instance__(Of LeggTilMonstringAnsatt)(m_LeggTilMonstringAnsatt)
                    Return m_LeggTilMonstringAnsatt
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As LeggTilMonstringAnsatt)
                    If value Is m_LeggTilMonstringAnsatt Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Resets the cache so the next read of LeggTilMonstringAnsatt runs its
                    ' constructor again.
                    Me.Dispose__Instance__(Of LeggTilMonstringAnsatt)(m_LeggTilMonstringAnsatt)
                End Set
            End Property

            Public m_MainWindow As MainWindow

            ''' <summary>
            ''' Example: set MainWindow to Nothing, then read MainWindow, and a different MainWindow
            ''' object comes back than the one held before the reset.
            ''' </summary>
            Public Property MainWindow() As MainWindow
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_MainWindow = Create__Instance__(Of MainWindow)(m_MainWindow)
                    Return m_MainWindow
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As MainWindow)
                    If value Is m_MainWindow Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Only the cached reference is cleared; any other code still holding the old
                    ' MainWindow keeps it.
                    Me.Dispose__Instance__(Of MainWindow)(m_MainWindow)
                End Set
            End Property

            Public m_Mer As Mer

            ''' <summary>
            ''' Same lazy cache for Mer: built once on first read, returned until set to Nothing.
            ''' </summary>
            Public Property Mer() As Mer
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_Mer = Create__Instance__(Of Mer)(m_Mer)
                    Return m_Mer
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As Mer)
                    If value Is m_Mer Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        ' Assigning New Mer() throws ArgumentException because it is a different
                        ' reference from m_Mer.
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Of Mer)(m_Mer)
                End Set
            End Property

            Public m_NyPerson As NyPerson

            ''' <summary>
            ''' NyPerson is built on demand; reading it from inside NyPerson's own constructor
            ''' throws InvalidOperationException in Create__Instance__.
            ''' </summary>
            Public Property NyPerson() As NyPerson
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_NyPerson = Create__Instance__(Of NyPerson)(m_NyPerson)
                    Return m_NyPerson
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As NyPerson)
                    If value Is m_NyPerson Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Sets m_NyPerson to Nothing so the following read builds a fresh NyPerson.
                    Me.Dispose__Instance__(Of NyPerson)(m_NyPerson)
                End Set
            End Property

            Public m_PrintPreviewer As PrintPreviewer

            ''' <summary>
            ''' Cached PrintPreviewer instance, created on first read through the shared creation
            ''' guard.
            ''' </summary>
            Public Property PrintPreviewer() As PrintPreviewer
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_PrintPreviewer = Create__Instance__(Of PrintPreviewer)(m_PrintPreviewer)
                    Return m_PrintPreviewer
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As PrintPreviewer)
                    If value Is m_PrintPreviewer Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' The discarded PrintPreviewer is not closed here; only the reference held by
                    ' this class is dropped.
                    Me.Dispose__Instance__(Of PrintPreviewer)(m_PrintPreviewer)
                End Set
            End Property

            Public m_PrintRapport As PrintRapport

            ''' <summary>
            ''' PrintRapport follows the same create-once, reset-with-Nothing rule as the other
            ''' window properties.
            ''' </summary>
            Public Property PrintRapport() As PrintRapport
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_PrintRapport = Create__Instance__(Of PrintRapport)(m_PrintRapport)
                    Return m_PrintRapport
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As PrintRapport)
                    If value Is m_PrintRapport Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        ' Only Nothing, or the cached PrintRapport itself, is accepted; anything
                        ' else ends here with ArgumentException.
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Me.Dispose__Instance__(Of PrintRapport)(m_PrintRapport)
                End Set
            End Property

            Public m_RedigerAvdeling As RedigerAvdeling

            ''' <summary>
            ''' First read constructs a RedigerAvdeling; later reads return the same object until
            ''' the property is set to Nothing.
            ''' </summary>
            Public Property RedigerAvdeling() As RedigerAvdeling
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_RedigerAvdeling = Create__Instance__(Of RedigerAvdeling)(m_RedigerAvdeling)
                    Return m_RedigerAvdeling
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As RedigerAvdeling)
                    If value Is m_RedigerAvdeling Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Clears the cached RedigerAvdeling so the next read constructs a new one.
                    Me.Dispose__Instance__(Of RedigerAvdeling)(m_RedigerAvdeling)
                End Set
            End Property

            Public m_RedigerPeriode As RedigerPeriode

            ''' <summary>
            ''' Same pattern for RedigerPeriode; its creation is guarded separately by its own type
            ''' key.
            ''' </summary>
            Public Property RedigerPeriode() As RedigerPeriode
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_RedigerPeriode = Create__Instance__(Of RedigerPeriode)(m_RedigerPeriode)
                    Return m_RedigerPeriode
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As RedigerPeriode)
                    If value Is m_RedigerPeriode Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Resetting RedigerPeriode leaves every other cached window untouched; each
                    ' type has its own field.
                    Me.Dispose__Instance__(Of RedigerPeriode)(m_RedigerPeriode)
                End Set
            End Property

            Public m_RedigerPerson As RedigerPerson

            ''' <summary>
            ''' RedigerPerson is cached independently of NyPerson and every other window type here.
            ''' </summary>
            Public Property RedigerPerson() As RedigerPerson
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_RedigerPerson = Create__Instance__(Of RedigerPerson)(m_RedigerPerson)
                    Return m_RedigerPerson
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As RedigerPerson)
                    If value Is m_RedigerPerson Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' The next read after this reset runs the RedigerPerson constructor again.
                    Me.Dispose__Instance__(Of RedigerPerson)(m_RedigerPerson)
                End Set
            End Property

            Public m_VelgAarsakStempling As VelgAarsakStempling

            ''' <summary>
            ''' VelgAarsakStempling is constructed lazily on first read and cached in
            ''' m_VelgAarsakStempling.
            ''' </summary>
            Public Property VelgAarsakStempling() As VelgAarsakStempling
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_VelgAarsakStempling = Create__Instance__(Of VelgAarsakStempling)(m_VelgAarsakStempling)
                    Return m_VelgAarsakStempling
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As VelgAarsakStempling)
                    If value Is m_VelgAarsakStempling Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Drops the cached VelgAarsakStempling reference without closing the window.
                    Me.Dispose__Instance__(Of VelgAarsakStempling)(m_VelgAarsakStempling)
                End Set
            End Property

            Public m_VelgTidregAns As VelgTidregAns

            ''' <summary>
            ''' VelgTidregAns uses the same lazy construction and single-instance cache as the
            ''' others.
            ''' </summary>
            Public Property VelgTidregAns() As VelgTidregAns
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_VelgTidregAns = Create__Instance__(Of VelgTidregAns)(m_VelgTidregAns)
                    Return m_VelgTidregAns
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As VelgTidregAns)
                    If value Is m_VelgTidregAns Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' After this reset the cache for VelgTidregAns is empty until the next read.
                    Me.Dispose__Instance__(Of VelgTidregAns)(m_VelgTidregAns)
                End Set
            End Property

            Public m_VersjonInfo As VersjonInfo

            ''' <summary>
            ''' VersjonInfo is the last window property and follows the same create-once,
            ''' reset-with-Nothing rule.
            ''' </summary>
            Public Property VersjonInfo() As VersjonInfo
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Get
                    m_VersjonInfo = Create__Instance__(Of VersjonInfo)(m_VersjonInfo)
                    Return m_VersjonInfo
                End Get
                <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
                Set(value As VersjonInfo)
                    If value Is m_VersjonInfo Then
                        Return
                    End If
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Like every setter here, this only forgets the cached VersjonInfo; the object
                    ' itself is left as it was.
                    Me.Dispose__Instance__(Of VersjonInfo)(m_VersjonInfo)
                End Set
            End Property

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(Instance As T) As T
                If Instance Is Nothing Then
                    ' A ThreadStatic field starts as Nothing on every thread and has no per-thread
                    ' initializer, so the table is created lazily the first time a window is built
                    ' on a given thread.
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' Example: if AddNote's constructor reads My.Windows.AddNote, that getter
                        ' still sees m_AddNote as Nothing, because the field is assigned only
                        ' after New T() returns, so it calls back in here. The AddNote key is
                        ' already present, so this throws instead of recursing until the stack
                        ' overflows.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' Only the key matters; the stored value is always Nothing. Different types
                    ' can nest: if MainWindow's constructor reads My.Windows.Mer, both keys are
                    ' present at once and both windows are built. Add cannot hit a duplicate key
                    ' here because ContainsKey was checked first.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    ' The new window is returned but not stored here. The calling property getter
                    ' assigns it to its field. The mark comes off when the constructor returns or
                    ' throws, so the window can be built again after it is set to Nothing.
                    Try
                        Return New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    ' A cached window is returned as it is, with no further test, until its
                    ' property is set to Nothing.
                    Return Instance
                End If
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                ' Parameterless and does nothing beyond the base constructor. The EditorBrowsable
                ' attribute keeps it out of IntelliSense.
                MyBase.New()
            End Sub

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2116:AptcaMethodsShouldOnlyCallAptcaMethods")> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2116:AptcaMethodsShouldOnlyCallAptcaMethods")> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2116:AptcaMethodsShouldOnlyCallAptcaMethods")> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2116:AptcaMethodsShouldOnlyCallAptcaMethods")> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Maps each window type currently under construction to Nothing. ThreadStatic gives
            ''' every thread its own table, so a window built on one thread never blocks creation of
            ''' the same type on another.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
        End Class

    End Module
End Namespace

#End If
