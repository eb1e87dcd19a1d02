/* Stand-in for the SAT fiscal device and its makers' drivers (GERSAT.dll, mfe.dll), also behind the
   Unimake.SAT stand-in: a plain emulated SAT. It keeps its state while the process runs (activation
   code, contributor's CNPJ, blocked or not, last sale) and answers each command in the SAT reply
   format, pipe-separated fields starting with the session number, computed from the command's input.
   Build: gcc -shared -fPIC -o libGERSAT.dll.so satdevice.c (one library a driver name). */
#define _GNU_SOURCE
#include <locale.h>
#include <pthread.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define SERIE 900004019
#define NHIST 100

static pthread_mutex_t mu = PTHREAD_MUTEX_INITIALIZER;
static char codigo[64], cnpjContrib[32], tipoInter[16] = "ETHE", tipoLan[16] = "DHCP", assinatura[400];
static int cUFAtivo, bloqueado, ultimoCFe;
static char ultChave[48], ultData[16], ultCPF[32];
static double ultTotal;
static struct { int sessao; char *resp; } hist[NHIST];
static int nHist;

/* Formats a reply, keeps it for ConsultarNumeroSessao and returns it; the device owns the buffer. */
static const char *resp(int sessao, const char *fmt, ...) {
    va_list ap;
    char *corpo, *r;
    va_start(ap, fmt);
    if (vasprintf(&corpo, fmt, ap) < 0) corpo = NULL;
    va_end(ap);
    if (!corpo || asprintf(&r, "%d|%s", sessao, corpo) < 0) r = NULL;
    free(corpo);
    int i = nHist++ % NHIST;
    free(hist[i].resp);
    hist[i].sessao = sessao;
    hist[i].resp = r;
    pthread_mutex_unlock(&mu);
    return r;
}

static void entra(void) {
    static __thread locale_t c;
    if (!c) c = newlocale(LC_NUMERIC_MASK, "C", (locale_t)0);
    uselocale(c);
    pthread_mutex_lock(&mu);
}

/* The refusal of command cc (reply codes cc000..cc099), or NULL when it may run; alerta is the
   extra alert field of the sale replies. */
static const char *recusa(int s, int cc, const char *cod, const char *alerta, int mesmoBloqueado) {
    if (!codigo[0]) return resp(s, "%02d002|%sSAT ainda não ativado.||", cc, alerta);
    if (!cod || strcmp(cod, codigo)) return resp(s, "%02d001|%sCódigo de ativação inválido.||", cc, alerta);
    if (bloqueado && !mesmoBloqueado) return resp(s, "%02d006|%sSAT bloqueado pelo contribuinte.||", cc, alerta);
    return NULL;
}

/* Copies the text of <nome> found between ini and fim into val; returns 1 when found. */
static int tag(const char *ini, const char *fim, const char *nome, char *val, size_t n) {
    char ab[64], fe[64];
    snprintf(ab, sizeof ab, "<%s>", nome);
    snprintf(fe, sizeof fe, "</%s>", nome);
    const char *a = strstr(ini, ab), *b;
    if (!a || a >= fim || !(b = strstr(a, fe)) || b > fim) { if (n) val[0] = 0; return 0; }
    a += strlen(ab);
    size_t k = (size_t)(b - a) < n - 1 ? (size_t)(b - a) : n - 1;
    memcpy(val, a, k);
    val[k] = 0;
    return 1;
}

static double num(const char *ini, const char *fim, const char *nome) {
    char v[64];
    return tag(ini, fim, nome, v, sizeof v) ? strtod(v, NULL) : 0;
}

/* Replaces del characters at position at of s with ins; frees s. */
static char *troca(char *s, size_t at, size_t del, const char *ins) {
    char *r;
    if (asprintf(&r, "%.*s%s%s", (int)at, s, ins, s + at + del) < 0) r = NULL;
    free(s);
    return r;
}

static char *base64(const char *s) {
    static const char t[] = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/";
    size_t n = strlen(s), i, j = 0;
    char *r = malloc(4 * (n / 3 + 1) + 1);
    const unsigned char *u = (const unsigned char *)s;
    for (i = 0; i < n; i += 3) {
        unsigned v = u[i] << 16 | (i + 1 < n ? u[i + 1] << 8 : 0) | (i + 2 < n ? u[i + 2] : 0);
        r[j++] = t[v >> 18 & 63];
        r[j++] = t[v >> 12 & 63];
        r[j++] = i + 1 < n ? t[v >> 6 & 63] : '=';
        r[j++] = i + 2 < n ? t[v & 63] : '=';
    }
    r[j] = 0;
    return r;
}

/* The QR-code signature field: a plain FNV-1a digest of the QR-code data. */
static void assina(const char *dados, char *out) {
    unsigned long long h = 1469598103934665603ULL;
    for (; *dados; dados++) h = (h ^ (unsigned char)*dados) * 1099511628211ULL;
    sprintf(out, "%016llx", h);
}

/* Builds the 44-digit key, stamps the CF-e (Id, ide fields, vCFe) and formats the reply fields
   from the Base64 CF-e on; returns NULL when the XML lacks infCFe/ide. */
static char *autoriza(const char *dados, const char *cnpjEmit, double total, const char *cpf, char *chave, char *ts) {
    time_t agora = time(NULL);
    struct tm tm;
    char ins[400], qr[200], sig[20];
    localtime_r(&agora, &tm);
    strftime(ts, 15, "%Y%m%d%H%M%S", &tm);
    int cNF = rand() % 1000000, soma = 0, peso = 2;
    ultimoCFe = ultimoCFe % 999999 + 1;
    snprintf(chave, 48, "%02d%.4s%014lld59%09d%06d%06d", cUFAtivo, ts + 2, atoll(cnpjEmit), SERIE, ultimoCFe, cNF);
    for (int i = 42; i >= 0; i--) { soma += (chave[i] - '0') * peso; peso = peso == 9 ? 2 : peso + 1; }
    int dv = 11 - soma % 11;
    if (dv >= 10) dv = 0;
    chave[43] = '0' + dv;
    chave[44] = 0;

    char *x = strdup(dados), *p;
    size_t o;
    if (!(p = strstr(x, "<infCFe")) || !strstr(x, "<ide>")) { free(x); return NULL; }
    snprintf(ins, sizeof ins, " Id=\"CFe%s\" versao=\"0.08\"", chave);
    o = p - x + 7;
    x = troca(x, o, 0, ins);
    o = strstr(x, "<ide>") - x + 5;
    snprintf(ins, sizeof ins, "<cUF>%02d</cUF><cNF>%06d</cNF><mod>59</mod><nserieSAT>%09d</nserieSAT><nCFe>%06d</nCFe>"
             "<dEmi>%.8s</dEmi><hEmi>%.6s</hEmi><cDV>%d</cDV><tpAmb>2</tpAmb>", cUFAtivo, cNF, SERIE, ultimoCFe, ts, ts + 8, dv);
    x = troca(x, o, 0, ins);
    snprintf(ins, sizeof ins, "<vCFe>%.2f</vCFe>", total);
    if ((p = strstr(x, "<total/>")) || (p = strstr(x, "<total />"))) {
        o = p - x;
        x = troca(troca(x, o, p[6] == '/' ? 8 : 9, "<total></total>"), o + 7, 0, ins);
    } else if ((p = strstr(x, "</total>"))) {
        o = p - x;
        x = troca(x, o, 0, ins);
    }
    snprintf(qr, sizeof qr, "%s|%s|%.2f|%s", chave, ts, total, cpf);
    assina(qr, sig);
    char *b = base64(x), *r;
    if (asprintf(&r, "%s|%s|CFe%s|%.2f|%s|%s", b, ts, chave, total, cpf, sig) < 0) r = NULL;
    free(b);
    free(x);
    return r;
}

/* Checks a sale, computes its total from the items, and authorizes it. */
static const char *venda(int s, int cc, const char *cod, const char *dados, int guarda) {
    const char *al = cc == 6 ? "0000|" : "", *r = recusa(s, cc, cod, al, 0);
    if (r) return r;
    const char *fim = dados + strlen(dados), *d = dados, *e;
    char cnpj[32], cpf[32] = "", dest[600];
    double total = 0, pago = 0;
    int itens = 0;
    while ((d = strstr(d, "<det ")) && (e = strstr(d, "</det>"))) {
        double q = num(d, e, "qCom"), v = num(d, e, "vUnCom");
        total += (long long)(q * v * 100 + 0.5) / 100.0 - num(d, e, "vDesc") + num(d, e, "vOutro");
        itens++;
        d = e;
    }
    for (d = dados; (d = strstr(d, "<vMP>")); d++) pago += num(d, fim, "vMP");
    if (tag(dados, fim, "dest", dest, sizeof dest) && !tag(dest, dest + strlen(dest), "CNPJ", cpf, sizeof cpf))
        tag(dest, dest + strlen(dest), "CPF", cpf, sizeof cpf);
    tag(strstr(dados, "<emit>") ? strstr(dados, "<emit>") : fim, fim, "CNPJ", cnpj, sizeof cnpj);
    const char *motivo = !strstr(dados, "<CFe") ? "Arquivo não é um CF-e de venda."
        : !itens ? "CF-e sem itens."
        : strcmp(cnpj, cnpjContrib) ? "CNPJ do emitente difere do contribuinte ativado no SAT."
        : pago + 0.005 < total ? "Total dos meios de pagamento menor que o total do CF-e." : NULL;
    char chave[48], ts[16], *a = motivo ? NULL : autoriza(dados, cnpj, total, cpf, chave, ts);
    if (!a) return resp(s, "%02d010|%sErro de validação do conteúdo.||%s", cc, al, motivo ? motivo : "XML sem infCFe/ide.");
    if (guarda) {
        strcpy(ultChave, chave); strcpy(ultData, ts); strcpy(ultCPF, cpf);
        ultTotal = total;
    }
    r = cc == 6 ? resp(s, "06000|0000|Emitido com sucesso + conteúdo notas.|||%s", a)
                : resp(s, "09000|Emitido com sucesso||%s", a);
    free(a);
    return r;
}

const char *EnviarDadosVenda(int s, const char *cod, const char *dados) { entra(); return venda(s, 6, cod, dados ? dados : "", 1); }

const char *TesteFimAFim(int s, const char *cod, const char *dados) { entra(); return venda(s, 9, cod, dados ? dados : "", 0); }

const char *CancelarUltimaVenda(int s, const char *cod, const char *chave, const char *dados) {
    entra();
    const char *r = recusa(s, 7, cod, "0000|", 0);
    if (r) return r;
    if (!ultChave[0] || !chave || strncmp(chave, "CFe", 3) || strcmp(chave + 3, ultChave))
        return resp(s, "07007|0000|Chave não confere com o último CF-e-SAT emitido.||");
    char nova[48], ts[16], *a = autoriza(dados ? dados : "", cnpjContrib, ultTotal, ultCPF, nova, ts);
    if (!a) return resp(s, "07010|0000|Erro de validação do conteúdo.||XML sem infCFe/ide.");
    ultChave[0] = 0;
    r = resp(s, "07000|0000|Cupom cancelado com sucesso + conteúdo CF-e-SAT cancelado.|||%s", a);
    free(a);
    return r;
}

const char *ConsultarSAT(int s) { entra(); return resp(s, "08000|SAT em operação.||"); }

const char *AtivarSAT(int s, int subComando, const char *cod, const char *cnpj, int cUF) {
    entra();
    if (codigo[0]) return resp(s, "04003|SAT já ativado.||");
    if (!cod || !cod[0] || !cnpj || strlen(cnpj) != 14) return resp(s, "04007|Dados de ativação inválidos.||");
    snprintf(codigo, sizeof codigo, "%s", cod);
    snprintf(cnpjContrib, sizeof cnpjContrib, "%s", cnpj);
    cUFAtivo = cUF;
    return resp(s, "04000|Ativado corretamente (subcomando %d).||", subComando);
}

const char *ComunicarCertificadoICPBRASIL(int s, const char *cod, const char *certificado) {
    entra();
    const char *r = recusa(s, 5, cod, "", 0);
    if (r) return r;
    if (!certificado || !certificado[0]) return resp(s, "05003|Certificado inválido.||");
    return resp(s, "05000|Certificado transmitido com sucesso.||");
}

const char *ConsultarStatusOperacional(int s, const char *cod) {
    entra();
    const char *r = recusa(s, 10, cod, "", 0);
    if (r) return r;
    char ts[16];
    time_t agora = time(NULL);
    struct tm tm;
    localtime_r(&agora, &tm);
    strftime(ts, sizeof ts, "%Y%m%d%H%M%S", &tm);
    return resp(s, "10000|Resposta com Sucesso.|||%09d|%s|||||||CONECTADO|ALTO|||%s|01.00.00|0.08|%s|||%s||||0",
                SERIE, tipoLan, ts, ultChave, ultData);
}

const char *ConsultarNumeroSessao(int s, const char *cod, int cNumeroDeSessao) {
    entra();
    const char *r = recusa(s, 11, cod, "", 0);
    if (r) return r;
    for (int i = nHist - 1; i >= 0 && i >= nHist - NHIST; i--)
        if (hist[i % NHIST].sessao == cNumeroDeSessao) { r = hist[i % NHIST].resp; pthread_mutex_unlock(&mu); return r; }
    return resp(s, "11003|Sessão %d não existe.||", cNumeroDeSessao);
}

const char *ConfigurarInterfaceDeRede(int s, const char *cod, const char *dados) {
    entra();
    const char *r = recusa(s, 12, cod, "", 0);
    if (r) return r;
    char i[16], l[16];
    const char *fim = dados ? dados + strlen(dados) : NULL;
    if (!dados || !tag(dados, fim, "tipoInter", i, sizeof i) || !tag(dados, fim, "tipoLan", l, sizeof l))
        return resp(s, "12003|Erro de validação do conteúdo.||");
    strcpy(tipoInter, i);
    strcpy(tipoLan, l);
    return resp(s, "12000|Rede Configurada com Sucesso (%s/%s).||", i, l);
}

const char *AssociarAssinatura(int s, const char *cod, const char *CNPJvalue, const char *assinaturaCNPJs) {
    entra();
    const char *r = recusa(s, 13, cod, "", 0);
    if (r) return r;
    if (!CNPJvalue || strlen(CNPJvalue) != 28 || strcmp(CNPJvalue + 14, cnpjContrib))
        return resp(s, "13002|Erro de validação: CNPJ do contribuinte não confere.||");
    snprintf(assinatura, sizeof assinatura, "%s", assinaturaCNPJs ? assinaturaCNPJs : "");
    return resp(s, "13000|Assinatura do AC Registrada.||");
}

const char *AtualizarSoftwareSAT(int s, const char *cod) {
    entra();
    const char *r = recusa(s, 14, cod, "", 0);
    return r ? r : resp(s, "14000|Software Atualizado com Sucesso.||");
}

/* The log is the device's recent replies, one a line, in Base64. */
const char *ExtrairLogs(int s, const char *cod) {
    entra();
    const char *r = recusa(s, 15, cod, "", 0);
    if (r) return r;
    char *log = strdup(""), *b;
    for (int i = nHist > NHIST ? nHist - NHIST : 0; i < nHist; i++) {
        char *t;
        if (asprintf(&t, "%s%s\n", log, hist[i % NHIST].resp ? hist[i % NHIST].resp : "") >= 0) { free(log); log = t; }
    }
    b = base64(log);
    r = resp(s, "15000|Transferência completa.|||%s", b);
    free(b);
    free(log);
    return r;
}

const char *BloquearSAT(int s, const char *cod) {
    entra();
    const char *r = recusa(s, 16, cod, "", 0);
    if (r) return r;
    bloqueado = 1;
    return resp(s, "16000|Equipamento SAT bloqueado com sucesso.||");
}

const char *DesbloquearSAT(int s, const char *cod) {
    entra();
    const char *r = recusa(s, 17, cod, "", 1);
    if (r) return r;
    if (!bloqueado) return resp(s, "17003|SAT não está bloqueado.||");
    bloqueado = 0;
    return resp(s, "17000|Equipamento SAT desbloqueado com sucesso.||");
}

const char *TrocarCodigoDeAtivacao(int s, const char *cod, const char *opcao, const char *novoCodigo, const char *confNovoCodigo) {
    entra();
    const char *r = recusa(s, 18, cod, "", 0);
    if (r) return r;
    if (!novoCodigo || !confNovoCodigo || !novoCodigo[0] || strcmp(novoCodigo, confNovoCodigo))
        return resp(s, "18002|Código de ativação novo e confirmação não conferem.||");
    snprintf(codigo, sizeof codigo, "%s", novoCodigo);
    return resp(s, "18000|Código de ativação alterado com sucesso (opção %s).||", opcao ? opcao : "");
}
