Imports Xunit
Imports Xunit.Abstractions

' Windows Forms under Mono is not safe on several threads at once (forms opened by tests of different classes
' crashed the runner now and then), so the tests run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
' The classes run in one fixed order (by name), not in xunit's order of hashes, which changes from build to build.
<Assembly: Xunit.TestCollectionOrderer("RenreDex.Tests.ByNameCollectionOrderer", "RenreDex.Tests")>
' A box or dialog that nobody answers holds the run until CI stops it, with no word of the test that showed it. Each
' test's start and end are noted; a watch thread closes a modal window left open for a minute (as a user's Cancel),
' writing the test and the window's text to the error output, and ends the run when no test has started or ended for
' five minutes.
<Assembly: RenreDex.Tests.WatchEachTest>

Public Class ByNameCollectionOrderer
  Implements ITestCollectionOrderer

  Public Function OrderTestCollections(testCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
    Return testCollections.OrderBy(Function(c) c.DisplayName, StringComparer.Ordinal).ToList()
  End Function
End Class


<AttributeUsage(AttributeTargets.Assembly)>
Public NotInheritable Class WatchEachTest
  Inherits Xunit.Sdk.BeforeAfterTestAttribute

  Private Shared Last As String = "", Since As Date = Now
  Private Shared ReadOnly Watch As New Threading.Thread(AddressOf Watching) With {.IsBackground = True}

  Public Overrides Sub Before(ByVal methodUnderTest As Reflection.MethodInfo)
    Note("started " & methodUnderTest.DeclaringType.Name & "." & methodUnderTest.Name)
  End Sub

  Public Overrides Sub After(ByVal methodUnderTest As Reflection.MethodInfo)
    Note("ended " & methodUnderTest.DeclaringType.Name & "." & methodUnderTest.Name)
  End Sub

  Private Shared Sub Note(ByVal What As String)
    Last = What : Since = Now
    If Not Watch.IsAlive Then Watch.Start()
  End Sub

  Private Shared Sub Watching()
    Dim Seen As New Dictionary(Of Windows.Forms.Form, Date)
    Do
      Threading.Thread.Sleep(5000)
      Dim Open As List(Of Windows.Forms.Form)
      Try
        Open = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(f) f.Modal).ToList()
      Catch ex As InvalidOperationException
        Continue Do
      End Try
      For Each f As Windows.Forms.Form In Seen.Keys.Except(Open).ToList() : Seen.Remove(f) : Next
      For Each f As Windows.Forms.Form In Open
        If Not Seen.ContainsKey(f) Then Seen(f) = Now
        If Now - Seen(f) > TimeSpan.FromMinutes(1) Then
          Dim Text As Object = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)
          Console.Error.WriteLine("A window nobody answered for a minute, closed (test " & Last & "): " & If(Text, f.Text).ToString())
          f.BeginInvoke(New Windows.Forms.MethodInvoker(AddressOf f.Close))
          Seen(f) = Now
        End If
      Next
      If Now - Since > TimeSpan.FromMinutes(5) Then
        Console.Error.WriteLine("No test started or ended for five minutes; the last one " & Last & ".")
        Environment.Exit(1)
      End If
    Loop
  End Sub
End Class
