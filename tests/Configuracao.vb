' Os testes abrem portas fixas (WCF, EsListener, simuladores): um de cada vez.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
