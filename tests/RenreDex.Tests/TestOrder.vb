' Windows Forms under Mono is not safe on several threads at once (forms opened by tests of different classes
' crashed the runner now and then), so the tests run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
