' Mono's Windows Forms draws from one thread at a time: the test classes run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
