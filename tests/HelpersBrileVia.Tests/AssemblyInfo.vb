' SQL2 keeps its connections in the one Application state, so the tests run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
