Imports System.Reflection
Imports System.Threading

' Forms are built on one thread at a time: Windows Forms under Mono is not thread-safe.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the program's paths and scale set as StartForm sets them, a game opened as
''' StartForm.StartGame opens it, and a message pump so that the forms' timers run.
''' </summary>
Public Module Support

    Private m_Ready As Boolean = False

    Public Sub Init()
        If m_Ready Then Return
        Assert.True(Language.CheckDataPath())
        g_HPerc = Screen.PrimaryScreen.Bounds.Height / 900.0
        g_WPerc = Screen.PrimaryScreen.Bounds.Width / 1600.0
        g_Profile.Load(Language.g_ProfilePath & g_Profile.LoadLast() & ".pro")
        m_Ready = True
    End Sub

    ''' <summary>Shows a game form as StartGame does (modeless here, so the test can drive it).</summary>
    Public Function Open(ByVal aGame As GameBaseForm) As GameBaseForm
        Init()
        aGame.Show()
        Pump(300)
        Return aGame
    End Function

    ''' <summary>Runs the message loop for aMs milliseconds, or until aDone returns True.</summary>
    Public Sub Pump(ByVal aMs As Integer, Optional ByVal aDone As Func(Of Boolean) = Nothing)
        Dim lEnd As Date = Now.AddMilliseconds(aMs)
        While Now < lEnd
            Application.DoEvents()
            If aDone IsNot Nothing AndAlso aDone() Then Return
            Thread.Sleep(10)
        End While
    End Sub


    Private Const ANY_MEMBER As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>Reads a field of the form (or any object), private ones and the base form's included.</summary>
    Public Function Field(ByVal aObj As Object, ByVal aName As String) As Object
        Dim lType As Type = aObj.GetType()
        While lType.GetField(aName, ANY_MEMBER) Is Nothing
            lType = lType.BaseType
        End While
        Return lType.GetField(aName, ANY_MEMBER).GetValue(aObj)
    End Function

    ''' <summary>Calls a method of the form (or any object), private ones included.</summary>
    Public Function Invoke(ByVal aObj As Object, ByVal aName As String, ParamArray aArgs() As Object) As Object
        Dim lType As Type = aObj.GetType()
        While lType.GetMethod(aName, ANY_MEMBER) Is Nothing
            lType = lType.BaseType
        End While
        Return lType.GetMethod(aName, ANY_MEMBER).Invoke(aObj, aArgs)
    End Function

    ''' <summary>Raises one of the form's mouse events (MouseDown, MouseMove, MouseUp, MouseClick) at (aX, aY).</summary>
    Public Sub Mouse(ByVal aForm As Form, ByVal aEvent As String, ByVal aX As Single, ByVal aY As Single)
        Invoke(aForm, "On" & aEvent, New MouseEventArgs(MouseButtons.Left, 1, CInt(aX), CInt(aY), 0))
    End Sub

    ''' <summary>A left click at (aX, aY): down, up, click and mouse click, as the form gets them.</summary>
    Public Sub Click(ByVal aForm As Form, ByVal aX As Single, ByVal aY As Single)
        Mouse(aForm, "MouseDown", aX, aY)
        Mouse(aForm, "MouseUp", aX, aY)
        Invoke(aForm, "OnClick", EventArgs.Empty)
        Mouse(aForm, "MouseClick", aX, aY)
        Pump(50)
    End Sub

    ''' <summary>A click in the middle of a sprite (a SpriteClass, or anything with its m_Rect).</summary>
    Public Sub Hit(ByVal aForm As Form, ByVal aSprite As Object)
        Click(aForm, aSprite.m_Rect.X + aSprite.m_Rect.Width / 2, aSprite.m_Rect.Y + aSprite.m_Rect.Height / 2)
    End Sub

    ''' <summary>Closes and disposes a form at the end of a test, as StartGame disposes a game.</summary>
    Public Sub Done(ByVal aForm As Form)
        aForm.Close()
        aForm.Dispose()
    End Sub

End Module
