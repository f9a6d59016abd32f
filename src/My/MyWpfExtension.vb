' Supplies the WPF flavour of the My namespace, and is compiled only when the project's _MyType
' symbol is not "Empty". Module-level properties return the running WPF Application, plus
' Computer, User, Log and MyWindows objects that each come from their own ThreadSafeObjectProvider
' on first use. MyWindows caches one instance per window type in a public field. Its property
' getter creates the window through Create__Instance__ when the field is Nothing. Assigning
' Nothing through the setter drops the reference, so the next read builds a fresh window. A
' per-thread table of types under construction stops a window's constructor from reaching its own
' property.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF specific objects
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider creates its object lazily on the first GetInstance call and keeps a
        ''' separate instance for every thread, so two threads reading My.Computer get different
        ''' objects.
        ''' </summary>
        Private ReadOnly s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private ReadOnly s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        ''' <summary>
        ''' MyWindows comes from a per-thread provider, so the cached windows are per thread too. A
        ''' window opened through My.Windows on one thread is not the one another thread sees.
        ''' </summary>
        Private ReadOnly s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private ReadOnly s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Returns the application object for the running application
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Application
            Get
                ' Converts the current WPF Application to the project's own Application type.
                ' CType passes Nothing through when no application object exists, and throws
                ' InvalidCastException if Current is of some other type.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information for the current Web user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns application log object
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Provides access to all the forms defined in this project.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' DebuggerHidden keeps the debugger from stepping into this getter. The instance
                ' returned belongs to the calling thread.
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' EditorBrowsable Never hides this class from IntelliSense. It has one property per
        ''' project window, each backed by a public m_ field of the same window type.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' ThreadStatic gives every thread its own table, which starts as Nothing on each
            ''' thread, so Create__Instance__ allocates it on first use. The table holds the window
            ''' types whose constructors are running on this thread right now.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            ''' <summary>
            ''' Returns the cached instance untouched when one exists. Otherwise it marks T as under
            ''' construction, runs T's parameterless constructor and then unmarks T. If a window's
            ''' constructor reads its own My.Windows property, the getter re-enters here with the
            ''' field still Nothing, finds T in the table and throws instead of recursing without
            ''' end. Only the same type is blocked, so a winAbout constructor may still read
            ''' My.Windows.winTrace.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                If instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    ' The key alone is the marker and the value is never read. Add would throw on
                    ' a duplicate key, which the ContainsKey check above rules out.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    ' The New constraint requires a parameterless constructor. The type is removed
                    ' again afterwards, so that a dropped window can be built anew.
                    Try
                        Return New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            ''' <summary>
            ''' Only clears the caller's field through ByRef. The window object itself is not closed
            ''' here; closing it is left to other code.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
                Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' Public so the thread-safe provider, which needs a parameterless constructor, can
            ''' build it, yet hidden from editor listings.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString forward to Object unchanged. Overriding them here
            ''' attaches EditorBrowsable Never, which keeps them out of IntelliSense for My.Windows.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function

            ''' <summary>
            ''' Overloads shadows Object.GetType by signature with a Friend version that returns the
            ''' fixed type of MyWindows; it is also hidden from editor listings.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Reading creates the window on first access and writes it back into m_MainWindow, so
            ''' later reads return the same object. Writing accepts only Nothing or the instance
            ''' already held. Assigning the same instance does nothing, and assigning any other
            ''' window throws ArgumentException. Nothing clears the field, so the next read
            ''' constructs a new MainWindow, for example after the old one was closed.
            ''' </summary>
            Public Property MainWindow() As MainWindow
                Get
                    Me.m_MainWindow = Create__Instance__(Me.m_MainWindow)
                    Return Me.m_MainWindow
                End Get
                Set(ByVal value As MainWindow)
                    If value IsNot Me.m_MainWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_MainWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Public backing field: code that assigns it directly skips the setter's Nothing-only
            ''' check. The analysis suppression and EditorBrowsable attributes hide it from warnings
            ''' and listings.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_MainWindow As MainWindow
            ''' <summary>
            ''' Same create-on-read, clear-with-Nothing pattern as MainWindow, applied to winAbout.
            ''' </summary>
            Public Property winAbout() As winAbout
                Get
                    Me.m_winAbout = Create__Instance__(Me.m_winAbout)
                    Return Me.m_winAbout
                End Get
                Set(ByVal value As winAbout)
                    If value IsNot Me.m_winAbout Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_winAbout)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winAbout As winAbout
            ''' <summary>
            ''' Same pattern for winCastEdit: the getter's write-back keeps one winCastEdit alive
            ''' until this property is set to Nothing.
            ''' </summary>
            Public Property winCastEdit() As winCastEdit
                Get
                    Me.m_winCastEdit = Create__Instance__(Me.m_winCastEdit)
                    Return Me.m_winCastEdit
                End Get
                Set(ByVal value As winCastEdit)
                    If value IsNot Me.m_winCastEdit Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_winCastEdit)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winCastEdit As winCastEdit
            ''' <summary>
            ''' Same pattern for winCrewEdit; setting any other winCrewEdit instance throws
            ''' ArgumentException.
            ''' </summary>
            Public Property winCrewEdit() As winCrewEdit
                Get
                    Me.m_winCrewEdit = Create__Instance__(Me.m_winCrewEdit)
                    Return Me.m_winCrewEdit
                End Get
                Set(ByVal value As winCrewEdit)
                    If value IsNot Me.m_winCrewEdit Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_winCrewEdit)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winCrewEdit As winCrewEdit
            ''' <summary>
            ''' Same pattern for winSettings; reading it inside the winSettings constructor throws
            ''' InvalidOperationException.
            ''' </summary>
            Public Property winSettings() As winSettings
                Get
                    Me.m_winSettings = Create__Instance__(Me.m_winSettings)
                    Return Me.m_winSettings
                End Get
                Set(ByVal value As winSettings)
                    If value IsNot Me.m_winSettings Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_winSettings)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winSettings As winSettings
            ''' <summary>
            ''' Same pattern for winSettings2, cached separately from winSettings because it is a
            ''' distinct type.
            ''' </summary>
            Public Property winSettings2() As winSettings2
                Get
                    Me.m_winSettings2 = Create__Instance__(Me.m_winSettings2)
                    Return Me.m_winSettings2
                End Get
                Set(ByVal value As winSettings2)
                    If value IsNot Me.m_winSettings2 Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_winSettings2)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winSettings2 As winSettings2
            ''' <summary>
            ''' Same pattern for winShortCut.
            ''' </summary>
            Public Property winShortCut() As winShortCut
                Get
                    Me.m_winShortCut = Create__Instance__(Me.m_winShortCut)
                    Return Me.m_winShortCut
                End Get
                Set(ByVal value As winShortCut)
                    If value IsNot Me.m_winShortCut Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_winShortCut)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winShortCut As winShortCut
            ''' <summary>
            ''' Same pattern for winTrace.
            ''' </summary>
            Public Property winTrace() As winTrace
                Get
                    Me.m_winTrace = Create__Instance__(Me.m_winTrace)
                    Return Me.m_winTrace
                End Get
                Set(ByVal value As winTrace)
                    If value IsNot Me.m_winTrace Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_winTrace)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Last backing field; like the others, it stays Nothing until its property is first
            ''' read on this thread.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_winTrace As winTrace

        End Class
    End Module
End Namespace

#End If
