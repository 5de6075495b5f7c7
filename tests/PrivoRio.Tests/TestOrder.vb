' The add-in keeps its settings in Shared fields, so the test collections run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
