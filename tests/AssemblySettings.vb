' The add-in keeps its state in modules, as it does inside its host: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
