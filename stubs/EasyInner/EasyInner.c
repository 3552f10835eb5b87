/* Stand-in for EasyInner.dll (Topdata Inner SDK): simulated Inner units, only the functions Inner.vb calls. */
/* Pasta: $EASYINNER_PASTA, senao InnerCom ao lado desta biblioteca (a pasta do produto).
   unidadeNNN.txt: o que acontece na unidade NNN (a unidade existe se o arquivo existe); linhas:
     BATIDA;dd/MM/yy;HH:mm;tipo;cartao   batida off-line na memoria (tipo 11 saida; 10, ou outro abaixo de 12, entrada)
     CARTAO;E|S;cartao  CARTAO2;E|S;cartao  TECLADO;E|S;numero   leituras on-line (leitor 1, leitor 2, teclado)
     FUNCAO;E;numero                      tecla de função e o número da função digitado no teclado
     GIRO                                 a pessoa gira a catraca liberada   TEMPO   tempo esgotado
   Cada linha sai do arquivo quando a unidade a usa. servidorNNN.txt: o que o servidor enviou. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

typedef unsigned char B;
typedef struct {
    B padrao, online, teclado, eco, rele1, tempo1, rele2, tempo2, leitor, leitor1, leitor2, lista, digitos, master_libera,
      prox, wiegand, msg_leitor2;
    int empresa;
    char master[32];
} Config;
typedef struct {
    B habilita, tempo, teclado, leitor1, leitor2, catraca, bio, verif, ident, entradas, digitos, eco, tempo_tecl, cursor;
} Mudanca;
typedef struct {
    int conectada, online;
    Config cfg;
    Mudanca mud;
    B formas, liberada; /* liberada: 0 travada, 1 entrada, 2 saida */
    char ultimo[17];
} Unidade;

static Config staged;
static Mudanca smud;
static Unidade unid[1000];
static int porta_aberta = 0, porta = 0, tipo_conexao = 0;
static char pasta[1024];

static Unidade *u_(int n) { return (n >= 0 && n < 1000) ? &unid[n] : NULL; }

static void caminho(char *dst, const char *nome, int n) { snprintf(dst, 1100, "%s/%s%03d.txt", pasta, nome, n); }

static void escreve(int n, const char *fmt, ...) {
    char arq[1100], ts[32];
    time_t t = time(NULL);
    caminho(arq, "servidor", n);
    FILE *f = fopen(arq, "a");
    if (!f) return;
    strftime(ts, sizeof ts, "%d/%m/%Y %H:%M:%S", localtime(&t));
    fprintf(f, "%s ", ts);
    va_list ap;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fputc('\n', f);
    fclose(f);
}

static int existe(int n) {
    char arq[1100];
    caminho(arq, "unidade", n);
    return u_(n) && access(arq, F_OK) == 0;
}

/* Tira do arquivo da unidade a primeira linha de batida (batida=1) ou de leitura on-line (batida=0) e a copia em linha. */
static int tira_linha(int n, int batida, char *linha, size_t max) {
    char arq[1100];
    caminho(arq, "unidade", n);
    FILE *f = fopen(arq, "rb");
    if (!f) return 0;
    fseek(f, 0, SEEK_END);
    long tam = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *buf = malloc(tam + 2);
    size_t lido = fread(buf, 1, tam, f);
    fclose(f);
    buf[lido] = 0;
    int achou = 0;
    for (char *p = buf; *p; ) {
        char *fim = strchr(p, '\n');
        size_t len = fim ? (size_t)(fim - p) : strlen(p);
        char *prox = fim ? fim + 1 : p + len;
        while (len && (p[len - 1] == '\r' || p[len - 1] == ' ')) len--;
        if (len && p[0] != '#' && (strncmp(p, "BATIDA;", 7) == 0) == batida) {
            snprintf(linha, max, "%.*s", (int)len, p);
            memmove(p, prox, strlen(prox) + 1);
            if ((f = fopen(arq, "wb"))) { fputs(buf, f); fclose(f); }
            achou = 1;
            break;
        }
        p = prox;
    }
    free(buf);
    return achou;
}

static void cfg_texto(char *s, size_t m, const Config *c) {
    snprintf(s, m, "padrao_cartao=%d teclado=%d rele1=%d/%ds rele2=%d/%ds tipo_leitor=%d leitor1=%d leitor2=%d lista=%d "
             "digitos=%d master_libera=%d empresa=%d funcao_prox=%d wiegand2=%d/%d master=%s",
             c->padrao, c->teclado, c->rele1, c->tempo1, c->rele2, c->tempo2, c->leitor, c->leitor1, c->leitor2, c->lista,
             c->digitos, c->master_libera, c->empresa, c->prox, c->wiegand, c->msg_leitor2, c->master);
}

/* Cada comando a uma unidade leva 10 ms na linha, como uma troca pela porta. */
#define UNIDADE(n) Unidade *u = u_(n); if (!porta_aberta) return 2; usleep(10000); if (!u || !existe(n)) return 1;

B DefinirTipoConexao(B tipo) { if (tipo > 1) return 9; tipo_conexao = tipo; return 0; }

B AbrirPortaComunicacao(int p_) {
    const char *p = getenv("EASYINNER_PASTA");
    porta = p_;
    Dl_info info;
    if (p && *p) snprintf(pasta, sizeof pasta, "%s", p);
    else if (dladdr((void *)AbrirPortaComunicacao, &info) && info.dli_fname) {
        snprintf(pasta, sizeof pasta, "%s", info.dli_fname);
        char *b = strrchr(pasta, '/');
        snprintf(b ? b : pasta, sizeof pasta - (b ? b - pasta : 0), "/InnerCom");
    }
    mkdir(pasta, 0777);
    porta_aberta = 1;
    for (int n = 0; n < 1000; n++) unid[n].conectada = 0;
    return 0;
}

void FecharPortaComunicacao(void) {
    if (!porta_aberta) return;
    for (int n = 0; n < 1000; n++)
        if (unid[n].conectada) { escreve(n, "PORTA FECHADA"); unid[n].conectada = unid[n].online = 0; }
    porta_aberta = 0;
}

B Ping(int n) {
    UNIDADE(n)
    if (!u->conectada) escreve(n, tipo_conexao ? "CONECTADA TCP/IP porta %d" : "CONECTADA serial COM%d", porta);
    u->conectada = 1;
    return 0;
}
B PingOnLine(int n) { UNIDADE(n) return u->conectada && u->online ? 0 : 1; }

B DefinirPadraoCartao(B v) { staged.padrao = v; return 0; }
B ConfigurarInnerOffLine(void) { staged.online = 0; return 0; }
B ConfigurarInnerOnLine(void) { staged.online = 1; return 0; }
B HabilitarTeclado(B h, B e) { staged.teclado = h; staged.eco = e; return 0; }
B ConfigurarAcionamento1(B f, B t) { staged.rele1 = f; staged.tempo1 = t; return 0; }
B ConfigurarAcionamento2(B f, B t) { staged.rele2 = f; staged.tempo2 = t; return 0; }
B ConfigurarTipoLeitor(B v) { staged.leitor = v; return 0; }
B ConfigurarLeitor1(B v) { staged.leitor1 = v; return 0; }
B ConfigurarLeitor2(B v) { staged.leitor2 = v; return 0; }
B DefinirCodigoEmpresa(int v) { staged.empresa = v; return 0; }
B DefinirTipoListaAcesso(B v) { staged.lista = v; return 0; }
B DefinirQuantidadeDigitosCartao(B v) { staged.digitos = v; return 0; }
B CartaoMasterLiberaAcesso(B v) { staged.master_libera = v; return 0; }
B DefinirFuncaoDefaultLeitoresProximidade(B v) { staged.prox = v; return 0; }
B DefinirNumeroCartaoMaster(char *m) { snprintf(staged.master, sizeof staged.master, "%s", m ? m : ""); return 0; }
B ConfigurarWiegandDoisLeitores(B h, B e) { staged.wiegand = h; staged.msg_leitor2 = e; return 0; }
B HabilitarMudancaOnLineOffLine(B h, B t) { smud.habilita = h; smud.tempo = t; return 0; }
B DefinirEntradasMudancaOffLine(B t, B l1, B l2, B c) {
    smud.teclado = t; smud.leitor1 = l1; smud.leitor2 = l2; smud.catraca = c; smud.bio = 0;
    return 0;
}
B DefinirEntradasMudancaOffLineComBiometria(B t, B l1, B l2, B v, B i) {
    smud.teclado = t; smud.leitor1 = l1; smud.leitor2 = l2; smud.verif = v; smud.ident = i; smud.bio = 1;
    return 0;
}
B DefinirEntradasMudancaOnLine(B e) { smud.entradas = e; return 0; }
B DefinirConfiguracaoTecladoOnLine(B d, B e, B t, B c) {
    smud.digitos = d; smud.eco = e; smud.tempo_tecl = t; smud.cursor = c;
    return 0;
}

B EnviarConfiguracoes(int n) {
    UNIDADE(n)
    char s[512];
    u->cfg = staged;
    u->online = staged.online;
    u->liberada = 0;
    cfg_texto(s, sizeof s, &u->cfg);
    escreve(n, "CONFIGURACAO %s %s", u->online ? "ON-LINE" : "OFF-LINE", s);
    return 0;
}

B EnviarConfiguracoesMudancaAutomaticaOnLineOffLine(int n) {
    UNIDADE(n)
    Mudanca *c = &u->mud;
    *c = smud;
    escreve(n, "MUDANCA ON-LINE/OFF-LINE habilita=%d tempo=%ds off-line(teclado=%d leitor1=%d leitor2=%d catraca=%d%s) "
            "on-line(entradas=%d digitos=%d eco=%d tempo=%ds cursor=%d)",
            c->habilita, c->tempo, c->teclado, c->leitor1, c->leitor2, c->catraca, c->bio ? " biometria" : "",
            c->entradas, c->digitos, c->eco, c->tempo_tecl, c->cursor);
    return 0;
}

B EnviarMensagemPadraoOnLine(int n, B data, char *msg) {
    UNIDADE(n)
    escreve(n, "MENSAGEM PADRAO data=%d \"%s\"", data, msg ? msg : "");
    return 0;
}
B EnviarMensagemTemporariaOnLine(int n, B data, char *msg, B tempo) {
    UNIDADE(n)
    escreve(n, "MENSAGEM \"%s\" por %ds", msg ? msg : "", tempo);
    return 0;
}
B EnviarFormasEntradasOnLine(int n, B digitos, B eco, B forma, B tempo, B cursor) {
    UNIDADE(n)
    u->formas = forma;
    escreve(n, "FORMAS DE ENTRADA digitos=%d eco=%d forma=%d tempo=%ds cursor=%d", digitos, eco, forma, tempo, cursor);
    return 0;
}
B AcionarBipCurto(int n) { UNIDADE(n) escreve(n, "BIP CURTO"); return 0; }
B AcionarBipLongo(int n) { UNIDADE(n) escreve(n, "BIP LONGO"); return 0; }
B AcionarRele1(int n) { UNIDADE(n) escreve(n, "RELE 1 ACIONADO por %ds", u->cfg.tempo1); return 0; }
B AcionarRele2(int n) { UNIDADE(n) escreve(n, "RELE 2 ACIONADO por %ds", u->cfg.tempo2); return 0; }
B LiberarCatracaEntrada(int n) { UNIDADE(n) u->liberada = 1; escreve(n, "CATRACA LIBERADA ENTRADA"); return 0; }
B LiberarCatracaSaida(int n) { UNIDADE(n) u->liberada = 2; escreve(n, "CATRACA LIBERADA SAIDA"); return 0; }

/* A unidade informa o cartao com 16 digitos: completa com zeros a esquerda (no maximo 16 caracteres). */
static void copia_cartao(char *dst, const char *src, int completar) {
    size_t l = strlen(src);
    if (l > 16) l = 16;
    int z = completar ? 16 - (int)l : 0;
    memset(dst, '0', z);
    memcpy(dst + z, src, l);
    dst[z + l] = 0;
}

B ColetarBilhete(int n, B *tipo, B *dia, B *mes, B *ano, B *hora, B *minuto, char *cartao) {
    UNIDADE(n)
    char l[256], c[64] = "";
    int t, d, m, a, h, mi;
    while (tira_linha(n, 1, l, sizeof l)) {
        if (sscanf(l, "BATIDA;%d/%d/%d;%d:%d;%d;%63s", &d, &m, &a, &h, &mi, &t, c) != 7) {
            escreve(n, "LINHA INVALIDA %s", l);
            continue;
        }
        *tipo = (B)t; *dia = (B)d; *mes = (B)m; *ano = (B)(a % 100); *hora = (B)h; *minuto = (B)mi;
        copia_cartao(cartao, c, 1);
        escreve(n, "BILHETE COLETADO tipo=%d %02d/%02d/%02d %02d:%02d cartao=%s", t, d, m, a % 100, h, mi, cartao);
        return 0;
    }
    return 1;
}

B ReceberDadosOnLine(int n, B *origem, B *compl, char *cartao, B *dia, B *mes, B *ano, B *hora, B *minuto, B *segundo) {
    UNIDADE(n)
    char l[256], cmd[16] = "", sent = 'E', c[64] = "";
    if (!u->online) return 1;
    B f = u->formas, tecl = f == 1 || f == 4 || f == 5 || f == 7 || f == 10 || f == 12 || f == 14;
    B l1 = f == 2 || f == 4 || f == 6 || f == 7 || (f >= 11 && f <= 14), l2 = f == 3 || f == 5 || f == 6 || f == 7 || f >= 13;
    while (tira_linha(n, 0, l, sizeof l)) {
        sscanf(l, "%15[^;];%c;%63s", cmd, &sent, c);
        int saida = sent == 'S' || sent == 's';
        if (strcmp(cmd, "GIRO") == 0 && u->liberada) {
            *origem = 6; *compl = u->liberada == 2 ? 0 : 1;
            snprintf(c, sizeof c, "%s", u->ultimo);
            u->liberada = 0;
        } else if (strcmp(cmd, "TEMPO") == 0) {
            *origem = 5; *compl = 0; c[0] = 0;
        } else if ((strcmp(cmd, "CARTAO") == 0 && l1) || (strcmp(cmd, "CARTAO2") == 0 && l2)) {
            *origem = cmd[6] ? 3 : 2; *compl = saida ? 0 : 1;
        } else if (strcmp(cmd, "TECLADO") == 0 && tecl) {
            *origem = 1; *compl = saida ? 67 : 66;
        } else if (strcmp(cmd, "FUNCAO") == 0 && tecl) {
            *origem = 1; *compl = 65;
        } else {
            escreve(n, "IGNORADO (%s) %s", strcmp(cmd, "GIRO") == 0 ? "catraca travada" : "entrada nao habilitada", l);
            continue;
        }
        copia_cartao(cartao, c, c[0] != 0);
        if (*origem != 6) { snprintf(u->ultimo, sizeof u->ultimo, "%s", cartao); u->liberada = 0; }
        time_t t = time(NULL);
        struct tm *tm = localtime(&t);
        *dia = tm->tm_mday; *mes = tm->tm_mon + 1; *ano = tm->tm_year % 100;
        *hora = tm->tm_hour; *minuto = tm->tm_min; *segundo = tm->tm_sec;
        escreve(n, "LEITURA origem=%d complemento=%d cartao=%s", *origem, *compl, cartao);
        return 0;
    }
    return 1;
}
