' The tests (tests/PrimmeAcessoTestes.vb) set modPRINCIPAL.Configs as the command line does.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Testes")>
