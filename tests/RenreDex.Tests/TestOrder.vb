Imports Xunit
Imports Xunit.Abstractions

' Windows Forms under Mono is not safe on several threads at once (forms opened by tests of different classes
' crashed the runner now and then), so the tests run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
' The classes run in one fixed order (by name), not in xunit's order of hashes, which changes from build to build.
<Assembly: Xunit.TestCollectionOrderer("RenreDex.Tests.ByNameCollectionOrderer", "RenreDex.Tests")>

Public Class ByNameCollectionOrderer
  Implements ITestCollectionOrderer

  Public Function OrderTestCollections(testCollections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
    Return testCollections.OrderBy(Function(c) c.DisplayName, StringComparer.Ordinal).ToList()
  End Function
End Class
