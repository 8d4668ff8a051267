#!/usr/bin/env python3
"""Stand-in for Microsoft SQL Server (outside software that can't run here).

A small TDS 7.4 server for the configuration database, as Mono's System.Data.SqlClient speaks to it:
PRELOGIN (no encryption), LOGIN7 (any SQL login is accepted; Mono's client can't use Integrated Security here,
it asks Kerberos before it connects), SQL batches, RPC (sp_executesql,
sp_prepexec/sp_execute, stored procedures), transaction-manager requests and attention. Each database
(Initial Catalog) is one SQLite file <name>.db in the data folder; a database named in a login that does not
exist yet is created empty. `master` answers the catalogue look-ups. The SQL Server type of every column is
kept in the side table __coltypes, so result sets carry the types SqlClient expects. Only the T-SQL the
product sends is translated, as a set of rewrites on tokens.

Start: python3 stubs/sqlserver/sqlserver.py --port 14333 --data DATADIR   (listens on 127.0.0.1 only)
"""
import argparse, datetime, decimal, os, re, shutil, socketserver, sqlite3, struct, sys, threading, traceback
import uuid, zlib

DATA, TRACE, LOCK = '.', False, threading.Lock()
COLL = b'\x09\x04\xd0\x00\x34'          # SQL_Latin1_General_CP1_CI_AS
EPOCH = datetime.datetime(1900, 1, 1)


class SqlErr(Exception):
    def __init__(self, num, msg):
        Exception.__init__(self, msg)
        self.num = num


class Return(Exception):
    pass


# ----------------------------------------------------------------------------- values and types

INTLEN = {'tinyint': 1, 'smallint': 2, 'int': 4, 'bigint': 8}
BASE = {'integer': 'int', 'double': 'float', 'numeric': 'decimal', 'smalldatetime': 'datetime', 'date': 'datetime',
        'datetime2': 'datetime', 'datetimeoffset': 'datetime', 'xml': 'ntext', 'timestamp': 'varbinary',
        'rowversion': 'varbinary', 'smallmoney': 'money'}
TEXTTYPES = {'nvarchar', 'nchar', 'varchar', 'char', 'ntext', 'text'}
BINTYPES = {'varbinary', 'binary', 'image'}
TYPES = set(INTLEN) | TEXTTYPES | BINTYPES | {'bit', 'float', 'real', 'money', 'decimal', 'datetime', 'uniqueidentifier'}
AFFINITY = dict([(t, 'INTEGER') for t in list(INTLEN) + ['bit']] + [(t, 'REAL') for t in ('float', 'real', 'money')]
                + [('decimal', 'NUMERIC')] + [(t, 'BLOB') for t in BINTYPES])
# Catalogue columns that no side table describes.
CATALOG = {'crdate': ('datetime',), 'create_date': ('datetime',), 'dbid': ('smallint',), 'uid': ('smallint',),
           'groupid': ('smallint',), 'fileid': ('smallint',), 'id': ('int',)}
DATE_RE = re.compile(r'^\s*(?:(\d{4})-(\d{1,2})-(\d{1,2})|(\d{4})(\d{2})(\d{2})|(\d{1,2})/(\d{1,2})/(\d{4}))'
                     r'(?:[ T]+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d{1,7}))?)?\s*([AaPp][Mm])?)?\s*$')


def norm_type(name):
    t = BASE.get(name.lower(), name.lower())
    return t if t in TYPES else 'nvarchar'


def ticks(d):
    """(days since 1900, 1/300 seconds) of a datetime, SQL Server's datetime grid."""
    t = round((d.hour * 3600 + d.minute * 60 + d.second + d.microsecond / 1e6) * 300)
    days = (d.date() - EPOCH.date()).days
    return (days + 1, 0) if t >= 25920000 else (days, t)


def dt_str(d):
    """Stored form of a datetime: 'yyyy-mm-dd hh:mm:ss.fff' on the 1/300 second grid, so it sorts and compares."""
    days, t = ticks(d)
    day, ms = EPOCH + datetime.timedelta(days=days), round(t * 10 / 3)
    return '%04d-%02d-%02d %02d:%02d:%02d.%03d' % (day.year, day.month, day.day, ms // 3600000, ms // 60000 % 60,
                                                  ms // 1000 % 60, ms % 1000)


def to_dt(v):
    if isinstance(v, (int, float)):
        return EPOCH + datetime.timedelta(days=v)
    m = DATE_RE.match(str(v))
    if not m:
        raise SqlErr(241, 'Conversion failed when converting date and/or time from character string.')
    g = m.groups()
    y, mo, d = g[0:3] if g[0] else g[3:6] if g[3] else (g[8], g[6], g[7])
    h = int(g[9] or 0)
    if g[13]:
        h = h % 12 + (12 if g[13].lower() == 'pm' else 0)
    return datetime.datetime(int(y), int(mo), int(d), h, int(g[10] or 0), int(g[11] or 0),
                             int(((g[12] or '') + '000000')[:6]))


def date_literal(s):
    """A string literal that spells a full date becomes the stored datetime form."""
    if ('-' in s or '/' in s) and DATE_RE.match(s):
        try:
            return dt_str(to_dt(s))
        except (ValueError, SqlErr):
            pass
    return s


def to_num(v, kind=int):
    if isinstance(v, str):
        v = float({'true': 1, 'false': 0}.get(v.strip().lower(), v))
    return float(v) if kind is float else int(round(v)) if isinstance(v, float) else int(v)


def fmt_str(v):
    if isinstance(v, float) and v == int(v) and abs(v) < 1e15:
        return str(int(v))
    return v.decode('latin-1') if isinstance(v, bytes) else str(v)


def b_varchar(s):
    return bytes([len(s)]) + s.encode('utf-16-le')


def us_varchar(s):
    return struct.pack('<H', len(s)) + s.encode('utf-16-le')


def typeinfo(c):
    t, size = c['type'], c['size']
    fixed = {'bit': b'\x68\x01', 'float': b'\x6d\x08', 'real': b'\x6d\x04', 'money': b'\x6e\x08',
             'datetime': b'\x6f\x08', 'uniqueidentifier': b'\x24\x10'}
    if t in INTLEN:
        return bytes([0x26, INTLEN[t]])
    if t in fixed:
        return fixed[t]
    if t == 'decimal':
        return bytes([0x6a, 17, c['prec'] or 38, c['scale'] or 0])
    code = {'nvarchar': 0xe7, 'nchar': 0xef, 'varchar': 0xa7, 'char': 0xaf, 'varbinary': 0xa5, 'binary': 0xad,
            'ntext': 0x63, 'text': 0x23, 'image': 0x22}[t]
    if t in ('ntext', 'text', 'image'):
        return (bytes([code]) + struct.pack('<i', 0x7ffffffe if t == 'ntext' else 0x7fffffff)
                + (COLL if t != 'image' else b'') + b'\x01' + us_varchar(c['table'] or 't'))
    return bytes([code]) + struct.pack('<H', 0xffff if size == -1 else size * (2 if t[0] == 'n' else 1)) + (
        b'' if t in BINTYPES else COLL)


def encode(c, v):
    """The ROW bytes of one value of column c."""
    t = c['type']
    if t in TEXTTYPES or t in BINTYPES:
        data = None
        if v is not None and t in BINTYPES:
            data = bytes(v) if isinstance(v, (bytes, bytearray)) else fmt_str(v).encode('utf-8')
        elif v is not None:
            data = fmt_str(v).encode('utf-16-le' if t[0] == 'n' else 'cp1252', 'replace')
        if t in ('ntext', 'text', 'image'):
            return b'\x00' if data is None else b'\x10' + b'\x01' * 16 + b'\x00' * 8 + struct.pack('<i', len(data)) + data
        if c['size'] == -1:
            return b'\xff' * 8 if data is None else struct.pack('<Q', len(data)) + (
                struct.pack('<I', len(data)) + data if data else b'') + b'\x00' * 4
        return b'\xff\xff' if data is None else struct.pack('<H', len(data)) + data
    if v is None:
        return b'\x00'
    if t in INTLEN:
        return bytes([INTLEN[t]]) + to_num(v).to_bytes(INTLEN[t], 'little', signed=t != 'tinyint')
    if t == 'bit':
        return b'\x01' + bytes([1 if to_num(v) else 0])
    if t in ('float', 'real'):
        return b'\x08' + struct.pack('<d', to_num(v, float)) if t == 'float' else b'\x04' + struct.pack('<f', to_num(v, float))
    if t == 'money':
        n = int(decimal.Decimal(str(to_num(v, float))).scaleb(4).to_integral_value())
        return b'\x08' + struct.pack('<iI', n >> 32, n & 0xffffffff)
    if t == 'datetime':
        return b'\x08' + struct.pack('<iI', *ticks(to_dt(v)))
    if t == 'decimal':
        n = int(decimal.Decimal(str(v)).scaleb(c['scale'] or 0).to_integral_value())
        return b'\x11' + bytes([1 if n >= 0 else 0]) + abs(n).to_bytes(16, 'little')
    return b'\x10' + (uuid.UUID(bytes=bytes(v)) if isinstance(v, bytes) else uuid.UUID(str(v))).bytes_le


def infer(values):
    kinds = set(type(v) for v in values if v is not None)
    if kinds and kinds <= {int}:
        return 'bigint' if any(v is not None and not -2 ** 31 <= v < 2 ** 31 for v in values) else 'int'
    return 'float' if kinds and kinds <= {int, float} else 'varbinary' if kinds == {bytes} else 'nvarchar'


# ----------------------------------------------------------------------------- reading requests

class Reader:
    def __init__(self, data):
        self.d, self.p = data, 0
        n = struct.unpack('<I', data[:4])[0] if len(data) >= 4 else 0
        if 4 <= n <= len(data) and n < 0x10000:          # ALL_HEADERS (transaction descriptor) are skipped
            self.p = n

    def take(self, n):
        b = self.d[self.p:self.p + n]
        if len(b) < n:
            raise SqlErr(4002, 'The incoming tabular data stream (TDS) protocol stream is incorrect.')
        self.p += n
        return b

    def u(self, n):
        return int.from_bytes(self.take(n), 'little')

    def ustr(self, n):
        return self.take(n * 2).decode('utf-16-le')

    def param(self):
        """name, TYPE_INFO and value of one RPC parameter -> (name, value)"""
        name, _, t = self.ustr(self.u(1)).lstrip('@').lower(), self.u(1), self.u(1)
        fixed = {0x30: 1, 0x32: 1, 0x34: 2, 0x38: 4, 0x3a: 4, 0x3b: 4, 0x3c: 8, 0x3d: 8, 0x3e: 8, 0x7a: 4, 0x7f: 8}
        scale, size = 0, 0
        if t in (0x24, 0x26, 0x68, 0x6d, 0x6e, 0x6f):
            self.u(1)
        elif t in (0x6a, 0x6c):
            _, _, scale = self.take(3)
        elif t == 0x2a:
            scale = self.u(1)
        elif t in (0xa5, 0xa7, 0xad, 0xaf, 0xe7, 0xef):
            size = self.u(2)
            self.take(0 if t in (0xa5, 0xad) else 5)
        elif t in (0x22, 0x23, 0x63):
            self.take(4 if t == 0x22 else 9)
        elif t not in fixed and t != 0x28:
            raise SqlErr(8016, 'Parameter type 0x%02x is not supported by this stand-in.' % t)
        if t in fixed:
            data = self.take(fixed[t])
        elif size == 0xffff:                                # PLP: total length, then chunks up to a 0 chunk
            if self.u(8) == 0xffffffffffffffff:
                return name, None
            data, n = b'', self.u(4)
            while n:
                data, n = data + self.take(n), self.u(4)
        else:
            n = self.u(2 if t in (0xa5, 0xa7, 0xad, 0xaf, 0xe7, 0xef) else 4 if t in (0x22, 0x23, 0x63) else 1)
            if n in (0, 0xffff, 0xffffffff) and not (n == 0 and (t >= 0xa0 or t in (0x22, 0x23, 0x63))):
                return name, None
            data = self.take(n)
        return name, param_value(t, scale, data)


def param_value(t, scale, data):
    if t in (0x30, 0x32, 0x34, 0x38, 0x7f, 0x26, 0x68):
        return int.from_bytes(data, 'little', signed=len(data) > 1)
    if t in (0x3b, 0x3e, 0x6d):
        return struct.unpack('<f' if len(data) == 4 else '<d', data)[0]
    if t in (0x3c, 0x7a, 0x6e):
        n = struct.unpack('<i', data)[0] if len(data) == 4 else (lambda h, l: (h << 32) + l)(*struct.unpack('<iI', data))
        return float(decimal.Decimal(n).scaleb(-4))
    if t in (0x3a, 0x3d, 0x6f):
        days, tk = struct.unpack('<HH' if len(data) == 4 else '<iI', data)
        return dt_str(EPOCH + datetime.timedelta(days=days, **({'minutes': tk} if len(data) == 4 else
                                                               {'milliseconds': tk * 10 / 3})))
    if t in (0x6a, 0x6c):
        n = int.from_bytes(data[1:], 'little') * (1 if data[0] else -1)
        return float(decimal.Decimal(n).scaleb(-scale)) if scale else n
    if t == 0x24:
        return str(uuid.UUID(bytes_le=data)).upper()
    if t in (0x28, 0x2a):                                   # date, datetime2
        secs = int.from_bytes(data[:-3], 'little') / 10 ** scale if t == 0x2a else 0
        return dt_str(datetime.datetime(1, 1, 1) + datetime.timedelta(days=int.from_bytes(data[-3:], 'little'),
                                                                      seconds=secs))
    if t in (0xe7, 0xef, 0x63):
        return data.decode('utf-16-le')
    return data.decode('cp1252', 'replace') if t in (0xa7, 0xaf, 0x23) else bytes(data)


# ----------------------------------------------------------------------------- T-SQL tokens

TOKEN_RE = re.compile(r"""(\s+|--[^\n]*|/\*.*?\*/)|([Nn]?'(?:[^']|'')*')|(\[(?:[^\]]|\]\])*\])|("(?:[^"]|"")*")
  |(0[xX][0-9a-fA-F]*)|((?:\d+\.?\d*|\.\d+)(?:[eE][+-]?\d+)?)|([@#A-Za-z_\u0080-\uffff][\w@#$]*)
  |(<>|!=|<=|>=|!<|!>|\|\||[-+*/%=<>(),;.~&|^{}:?])""", re.S | re.X)
RESERVED = {'SELECT', 'FROM', 'WHERE', 'AND', 'OR', 'NOT', 'ON', 'JOIN', 'INNER', 'LEFT', 'RIGHT', 'OUTER', 'FULL',
            'CROSS', 'ORDER', 'GROUP', 'BY', 'HAVING', 'UNION', 'ALL', 'EXCEPT', 'INTERSECT', 'AS', 'SET', 'VALUES',
            'INTO', 'WITH', 'LIMIT', 'IS', 'NULL', 'IN', 'LIKE', 'BETWEEN', 'CASE', 'WHEN', 'THEN', 'ELSE', 'END',
            'EXISTS', 'DISTINCT', 'TOP', 'ASC', 'DESC', 'INSERT', 'UPDATE', 'DELETE', 'OUTPUT', 'OVER'}
STMT_KW = {'SELECT', 'INSERT', 'UPDATE', 'DELETE', 'CREATE', 'DROP', 'ALTER', 'TRUNCATE', 'EXEC', 'EXECUTE', 'SET',
           'DECLARE', 'IF', 'ELSE', 'BEGIN', 'COMMIT', 'ROLLBACK', 'USE', 'BACKUP', 'RESTORE', 'PRINT', 'RETURN',
           'END', 'GO'}


class Tok(tuple):
    """(kind, text): w word, q quoted name, s string, n number, x hex, o operator, p parameter."""
    kind = property(lambda self: self[0])
    text = property(lambda self: self[1])
    up = property(lambda self: self[1].upper() if self[0] == 'w' else None)


def T(kind, text):
    return Tok((kind, text))


LP, RP, COMMA, DOT = T('o', '('), T('o', ')'), T('o', ','), T('o', '.')


def tokenize(sql):
    out, pos = [], 0
    while pos < len(sql):
        m = TOKEN_RE.match(sql, pos)
        if not m:
            raise SqlErr(102, "Incorrect syntax near '%s'." % sql[pos:pos + 10])
        pos, g, s = m.end(), m.lastindex, m.group(m.lastindex)
        if g == 2:
            out.append(T('s', s[s.index("'") + 1:-1].replace("''", "'")))
        elif g in (3, 4):
            out.append(T('q', s[1:-1].replace(']]', ']') if g == 3 else s[1:-1].replace('""', '"')))
        elif g > 4:
            out.append(T('xnwo'[g - 5], s))
    return out


def render(toks):
    out, prev = [], None
    for t in toks:
        k, s = t
        if k in ('q', 's'):
            q = '"' if k == 'q' else "'"
            s = q + s.replace(q, q + q) + q
        elif k == 'x':
            s = "X'" + s[2:] + ('0' if len(s) % 2 else '') + "'"
        if out and (t in (DOT, RP, COMMA) or prev in (DOT, LP) or t == LP and out[-1][-1:].isalnum()):
            out[-1] += s
        else:
            out.append(s)
        prev = t
    return ' '.join(out)


def is_name(t):
    return t.kind == 'q' or t.kind == 'w' and t.up not in RESERVED and not t.text.startswith('@')


def close_paren(toks, i):
    depth = 0
    for j in range(i, len(toks)):
        depth += (toks[j] == LP) - (toks[j] == RP)
        if depth == 0 and toks[j] == RP:
            return j
    raise SqlErr(102, "Incorrect syntax near '('.")


def top_level(toks, test, start=0):
    """Index of the first token outside parentheses that passes test, else len(toks)."""
    depth = 0
    for i in range(start, len(toks)):
        depth += (toks[i] == LP) - (toks[i] == RP)
        if depth == 0 and test(toks[i]) or depth < 0:
            return i
    return len(toks)


def split_top(toks, sep=COMMA):
    parts, cur, depth = [], [], 0
    for t in toks:
        depth += (t == LP) - (t == RP)
        if depth == 0 and t == sep:
            parts, cur = parts + [cur], []
        else:
            cur.append(t)
    return parts + [cur]


def split_statements(toks):
    """Statements of a batch; IF <condition>, ELSE, BEGIN and END stand as statements of their own."""
    stmts, cur, depth, case = [], [], 0, 0
    for i, t in enumerate(toks):
        up = t.up
        if depth == 0 and t == ('o', ';'):
            stmts, cur = stmts + [cur] if cur else stmts, []
            continue
        if depth == 0 and up in STMT_KW and cur and not (up in ('END', 'ELSE') and case):
            first, prev = cur[0].up, cur[-1].up
            if not (first in ('CREATE', 'ALTER') and len(cur) > 1 and cur[1].up in ('PROCEDURE', 'PROC', 'VIEW')
                    or up == 'SELECT' and (first == 'INSERT' or prev in ('UNION', 'ALL', 'EXCEPT', 'INTERSECT'))
                    or up == 'SET' and first == 'UPDATE' and not any(c.up == 'SET' for c in cur)
                    or up in ('UPDATE', 'DELETE') and prev == 'ON' or up in ('DROP', 'ALTER') and first == 'ALTER'):
                stmts, cur = stmts + [cur], []
        case += (up == 'CASE') - (up == 'END' and case > 0)
        depth += (t == LP) - (t == RP)
        cur.append(t)
        if len(cur) == 1 and (up in ('ELSE', 'END') and not case or up == 'BEGIN' and (
                i + 1 == len(toks) or toks[i + 1].up not in ('TRAN', 'TRANSACTION'))):
            stmts, cur = stmts + [cur], []
    return stmts + [cur] if cur else stmts


# ----------------------------------------------------------------------------- expression rewrites

FUNCS = {'ISNULL': 'ifnull', 'LEN': 'len_', 'LEFT': 'left_', 'RIGHT': 'right_', 'SCOPE_IDENTITY': 'last_insert_rowid',
         'SUBSTRING': 'substr', 'CHARINDEX': 'charindex', 'DATALENGTH': 'length'}
CALL = [LP, RP]
SYSVARS = {'@@IDENTITY': [T('w', 'last_insert_rowid')] + CALL, '@@ROWCOUNT': [T('w', 'changes')] + CALL,
           '@@ERROR': [T('n', '0')], '@@VERSION': [T('s', 'SQL Server stand-in, SQLite ' + sqlite3.sqlite_version)]}
HINTS = {'NOLOCK', 'ROWLOCK', 'UPDLOCK', 'HOLDLOCK', 'READPAST', 'TABLOCK', 'TABLOCKX', 'XLOCK', 'READUNCOMMITTED'}
CHAIN_STOP = {'AND', 'OR', 'NOT', 'AS', 'FROM', 'WHERE', 'THEN', 'ELSE', 'WHEN', 'END', 'SELECT', 'ON', 'SET', 'IS',
              'LIKE', 'IN', 'BETWEEN', 'BY', 'CASE', 'VALUES', 'ORDER', 'GROUP', 'HAVING', 'DESC', 'ASC'}


def strip_names(toks):
    """db..name, db.dbo.name and dbo.name lose their prefixes; INFORMATION_SCHEMA.X and sys.X name views."""
    out, i = [], 0
    while i < len(toks):
        t, nxt, after = (toks[i:i + 3] + [None, None])[:3]
        if t.kind in ('w', 'q') and nxt == DOT and after is not None:
            if after == DOT or t.text.lower() == 'dbo' or after.text.lower() == 'dbo' and toks[i + 3:i + 4] == [DOT]:
                i += 3 if after == DOT else 2
                continue
            if t.text.upper() in ('INFORMATION_SCHEMA', 'SYS'):
                name = after.text.lower()
                out.append(T('w', 'information_schema_' + name if t.text.upper() == 'INFORMATION_SCHEMA' else
                             {'databases': 'sysdatabases', 'objects': 'sysobjects'}.get(name, name)))
                i += 3
                continue
        out.append(t)
        i += 1
    return out


def xlate(toks, s):
    """Expression rewrites shared by every statement; s is the session (parameters, transaction)."""
    out, i, toks = [], 0, strip_names(toks)
    while i < len(toks):
        t, nxt, up = toks[i], toks[i + 1] if i + 1 < len(toks) else None, toks[i].up
        if t.kind == 's':
            out.append(T('s', date_literal(t.text)))
        elif t == ('o', '{') and toks[i + 3:i + 4] == [('o', '}')]:        # {ts '...'}
            out.append(T('s', date_literal(toks[i + 2].text)))
            i += 3
        elif up == '@@TRANCOUNT' or up == '@@SPID':
            out.append(T('n', str(int(s.in_tran) if up == '@@TRANCOUNT' else s.spid)))
        elif t.kind == 'w' and t.text.startswith('@@'):
            out.extend(SYSVARS.get(up, [T('w', 'NULL')]))
        elif t.kind == 'w' and t.text.startswith('@'):
            out.append(T('p', ':' + t.text[1:].lower()))
        elif up == 'WITH' and nxt == LP and i + 2 < len(toks) and toks[i + 2].up in HINTS:
            i = close_paren(toks, i + 1)
        elif t == LP and nxt is not None and nxt.up in HINTS and toks[i + 2:i + 3] == [RP]:
            i += 2
        elif up == 'COLLATE':
            i += 1
        elif t.kind == 'o' and t.text in ('!<', '!>'):
            out.append(T('o', '>=' if t.text == '!<' else '<='))
        elif nxt == LP and up in ('CONVERT', 'CAST', 'DATEADD', 'DATEDIFF'):
            j = close_paren(toks, i + 1)
            args = split_top(toks[i + 2:j])
            if up == 'CAST':
                k = max(n for n, a in enumerate(toks[i + 2:j]) if a.up == 'AS')
                args = [toks[i + 3 + k:j], toks[i + 2:i + 2 + k]]
            nums = [a.text for a in args[0][1:] if a.kind in ('n', 'w')]
            first = args[0][0].text.lower() + ('(%s)' % nums[0] if nums and up in ('CONVERT', 'CAST') else '')
            out += [T('w', 'cnv_' if up in ('CONVERT', 'CAST') else up.lower()), LP, T('s', first)]
            for a in args[1:]:
                out += [COMMA] + xlate(a, s)
            out.append(RP)
            i = j
        elif nxt == LP and up in FUNCS:
            out.append(T('w', FUNCS[up]))
        else:
            out.append(t)
        i += 1
    plus_to_concat(out, s)
    return top_to_limit(out)


def plus_to_concat(toks, s):
    """'+' joins strings in T-SQL: a chain of '+' that holds a string operand becomes '||'."""
    def stringy(j):
        u = toks[j]
        return u.kind == 's' or u.kind == 'p' and isinstance(s.env.get(u.text[1:]), str) or u == ('w', 'cnv_') and \
            toks[j + 2].text.rstrip('()0123456789max').endswith('char')
    for i, t in enumerate(toks):
        if t != ('o', '+'):
            continue
        span, found = [i], False
        for step in (-1, 1):
            j, depth = i + step, 0
            while 0 <= j < len(toks):
                u = toks[j]
                if u in (LP, RP):
                    depth += 1 if (u == LP) == (step == 1) else -1
                    if depth < 0:
                        break
                elif depth == 0 and (u.kind == 'o' and u.text not in ('+', '-', '.', '||') or u.up in CHAIN_STOP):
                    break
                if depth == 0:
                    span += [j] if u == ('o', '+') else []
                    found = found or stringy(j)
                j += step
        if found:
            for j in span:
                toks[j] = T('o', '||')


def top_to_limit(toks):
    """SELECT [DISTINCT] TOP n ... -> SELECT [DISTINCT] ... LIMIT n, at the end of that SELECT."""
    for i in range(len(toks)):
        if i < len(toks) and toks[i].up == 'TOP' and i > 0 and toks[i - 1].up in ('SELECT', 'DISTINCT', 'ALL'):
            j = close_paren(toks, i + 1) if toks[i + 1] == LP else i + 1
            n, end = toks[i + 1:j + 1], j + 1 + (toks[j + 1:j + 2] == [('w', 'PERCENT')])
            k = top_level(toks, lambda t: False, end)
            toks[:] = toks[:i] + toks[end:k] + [T('w', 'LIMIT')] + n + toks[k:]
    return toks


# ----------------------------------------------------------------------------- DDL

def column_def(toks, s, table):
    """A T-SQL column definition -> (SQLite text, side-table row, identity seed or None, primary key flag)."""
    name, tname, k, nums = toks[0].text, toks[1].text.lower() if len(toks) > 1 else 'sql_variant', 2, []
    if toks[2:3] == [LP]:
        k = close_paren(toks, 2)
        nums, k = [t.text for t in toks[3:k] if t.kind in ('n', 'w')], k + 1
    t = norm_type(tname)
    size = -1 if nums and nums[0].lower() == 'max' or t in ('ntext', 'text', 'image') else \
        int(nums[0]) if nums and t in TEXTTYPES | BINTYPES else 1 if t in ('nchar', 'char', 'binary') else 4000
    prec, scale = (int(nums[0]) if nums else 18, int(nums[1]) if len(nums) > 1 else 0) if t == 'decimal' else (None, None)
    ident, pk, extra = None, False, []
    while k < len(toks):
        u = toks[k].up
        if u == 'IDENTITY':
            ident = int(float(toks[k + 2].text)) if toks[k + 1:k + 2] == [LP] else 1
            k = close_paren(toks, k + 1) if toks[k + 1:k + 2] == [LP] else k
        elif u == 'NOT' and toks[k + 1].up == 'NULL':
            extra.append('NOT NULL')
            k += 1
        elif u == 'DEFAULT':
            j = k + 1 + (toks[k + 1].text in ('-', '+'))
            j += toks[j].kind == 'w' and toks[j + 1:j + 2] == [LP]
            j = close_paren(toks, j) if toks[j] == LP else j
            expr = toks[k + 1:j + 1]
            while expr and expr[0] == LP and close_paren(expr, 0) == len(expr) - 1:
                expr = expr[1:-1]
            body = render(xlate(expr, s))
            extra.append('DEFAULT ' + (body if len(expr) <= 2 else '(' + body + ')'))
            k = j
        elif u == 'PRIMARY':
            pk, k = True, k + 1
        elif u == 'UNIQUE':
            extra.append('UNIQUE')
        elif u in ('REFERENCES', 'CHECK'):
            extra.append(render(xlate([x for x in toks[k:] if x.up not in ('CLUSTERED', 'NONCLUSTERED')], s)))
            break
        elif u in ('COLLATE', 'CONSTRAINT'):
            k += 1
        k += 1
    aff = AFFINITY.get(t, 'TEXT')
    sql = '"%s" %s' % (name, 'INTEGER PRIMARY KEY AUTOINCREMENT' if ident is not None else aff)
    sql += ''.join(' ' + e for e in extra) + (' COLLATE NOCASE' if aff == 'TEXT' else '')
    return sql.replace('NOT FOR REPLICATION', ''), (table, name, t, size, prec, scale, int(ident is not None)), ident, pk


def constraint_cols(ts):
    k = ts.index(LP)
    return [t.text for t in ts[k + 1:close_paren(ts, k)] if t.kind in ('w', 'q') and t.up not in ('ASC', 'DESC')]


def create_table(toks, s):
    name, j = toks[2].text, close_paren(toks, 3)
    cols, cons, side, ident, pks = [], [], [], None, []
    items = [it for it in split_top(toks[4:j]) if it]
    for it in items:
        ts = [t for t in it if t.up not in ('CLUSTERED', 'NONCLUSTERED')]
        ts = ts[2:] if ts[0].up == 'CONSTRAINT' else ts
        if ts[0].up not in ('PRIMARY', 'UNIQUE', 'FOREIGN', 'CHECK', 'INDEX'):
            sql, row, seed, pk = column_def(it, s, name)
            cols.append(sql)
            side.append(row)
            ident = (row[1], seed) if seed is not None else ident
            pks += [row[1]] if pk and seed is None else []
        elif ts[0].up in ('PRIMARY', 'UNIQUE'):
            pks += constraint_cols(ts) if ts[0].up == 'PRIMARY' else []
            if ts[0].up == 'UNIQUE':
                cons.append('UNIQUE (%s)' % ', '.join('"%s"' % c for c in constraint_cols(ts)))
        elif ts[0].up != 'INDEX':
            cons.append(render(xlate(ts, s)).replace('NOT FOR REPLICATION', ''))
    if pks and [p.lower() for p in pks] != [ident[0].lower()] if ident else pks:
        cons.append(('UNIQUE' if ident else 'PRIMARY KEY') + ' (%s)' % ', '.join('"%s"' % c for c in pks))
    s.db.execute('CREATE TABLE "%s" (%s)' % (name, ', '.join(cols + cons)))
    s.db.executemany('INSERT INTO __coltypes VALUES (?,?,?,?,?,?,?,?)', [r[:2] + (n,) + r[2:] for n, r in enumerate(side)])
    if ident and ident[1] != 1:
        s.db.execute('INSERT INTO sqlite_sequence (name, seq) VALUES (?, ?)', (name, ident[1] - 1))


def alter_table(toks, s):
    name, verb, rest = toks[2].text, toks[3].up, toks[4:]
    if verb == 'ADD':
        for it in split_top(rest):
            it = it[1:] if it[0].up == 'COLUMN' else it
            ts = [t for t in it if t.up not in ('CLUSTERED', 'NONCLUSTERED')]
            ts = ts[2:] if ts[0].up == 'CONSTRAINT' else ts
            if ts[0].up in ('PRIMARY', 'UNIQUE'):
                s.db.execute('CREATE UNIQUE INDEX IF NOT EXISTS "%s_pk" ON "%s" (%s)' % (
                    name, name, ', '.join('"%s"' % c for c in constraint_cols(ts))))
            elif ts[0].up not in ('FOREIGN', 'CHECK', 'DEFAULT'):     # those constraints are not kept
                sql, row, _, _ = column_def(it, s, name)
                s.db.execute('ALTER TABLE "%s" ADD COLUMN %s' % (name, sql.replace(' PRIMARY KEY AUTOINCREMENT', '')))
                n = s.db.execute('SELECT count(*) FROM __coltypes WHERE tbl = ?', (name,)).fetchone()[0]
                s.db.execute('INSERT INTO __coltypes VALUES (?,?,?,?,?,?,?,?)', row[:2] + (n,) + row[2:])
    elif verb == 'ALTER' and rest[0].up == 'COLUMN':
        row = column_def(rest[1:], s, name)[1]
        s.db.execute('UPDATE __coltypes SET type=?, size=?, prec=?, scale=? WHERE tbl=? AND col=?', row[2:6] + row[:2])
    elif verb == 'DROP' and rest[0].up == 'COLUMN':
        for it in split_top(rest[1:]):
            s.db.execute('ALTER TABLE "%s" DROP COLUMN "%s"' % (name, it[0].text))
            s.db.execute('DELETE FROM __coltypes WHERE tbl=? AND col=?', (name, it[0].text))


# ----------------------------------------------------------------------------- databases

def db_files():
    return dict((f[:-3].lower(), f[:-3]) for f in sorted(os.listdir(DATA)) if f.endswith('.db'))


def db_path(name, create=False):
    with LOCK:
        found = db_files().get(name.lower())
        if found or create:
            path = os.path.join(DATA, (found or name) + '.db')
            sqlite3.connect(path).close()
            return path


SETUP = """
CREATE TABLE IF NOT EXISTS __coltypes (tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, ord INTEGER, type TEXT,
  size INTEGER, prec INTEGER, scale INTEGER, ident INTEGER);
CREATE TABLE IF NOT EXISTS __procs (name TEXT COLLATE NOCASE PRIMARY KEY, params TEXT, body TEXT);
CREATE TEMP TABLE sysdatabases (name TEXT COLLATE NOCASE, dbid INTEGER, crdate TEXT);
CREATE TEMP VIEW sysobjects AS SELECT name, objid(name) AS id, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS xtype,
  CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS type, 1 AS uid FROM main.sqlite_master
  WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' AND substr(name, 1, 2) <> '__'
  UNION ALL SELECT name, objid(name), 'P', 'P', 1 FROM main.__procs;
CREATE TEMP VIEW sysusers AS SELECT 'dbo' AS name, 1 AS uid;
CREATE TEMP VIEW information_schema_tables AS SELECT db_name() AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA,
  name AS TABLE_NAME, CASE type WHEN 'table' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM main.sqlite_master
  WHERE type IN ('table', 'view') AND name NOT LIKE 'sqlite%' AND substr(name, 1, 2) <> '__';
"""
DATEPARTS = {'yy': 'year', 'yyyy': 'year', 'mm': 'month', 'm': 'month', 'dd': 'day', 'd': 'day', 'wk': 'week',
             'ww': 'week', 'hh': 'hour', 'mi': 'minute', 'n': 'minute', 'ss': 'second', 's': 'second'}
SECONDS = {'day': 86400, 'week': 604800, 'hour': 3600, 'minute': 60, 'second': 1}


def dateadd(part, n, d):
    if d is None or n is None:
        return None
    part, d, n = DATEPARTS.get(part, part), to_dt(d), int(n)
    if part in ('year', 'month'):
        months = d.month - 1 + n * (12 if part == 'year' else 1)
        y, m = d.year + months // 12, months % 12 + 1
        last = (datetime.date(y + m // 12, m % 12 + 1, 1) - datetime.timedelta(days=1)).day
        return dt_str(d.replace(year=y, month=m, day=min(d.day, last)))
    return dt_str(d + datetime.timedelta(seconds=n * SECONDS[part]))


def datediff(part, a, b):
    if a is None or b is None:
        return None
    part, a, b = DATEPARTS.get(part, part), to_dt(a), to_dt(b)
    if part in ('year', 'month'):
        return b.year - a.year if part == 'year' else (b.year - a.year) * 12 + b.month - a.month
    unit = SECONDS[part]                                # boundaries crossed, as SQL Server counts them
    return int((b - EPOCH).total_seconds() // unit - (a - EPOCH).total_seconds() // unit)


def cnv(tname, v, style=None):
    t = norm_type(tname.split('(')[0])
    if v is None:
        return None
    if t in INTLEN or t == 'bit':
        return min(to_num(v), 1) if t == 'bit' else to_num(v)
    if t in ('float', 'real', 'money', 'decimal'):
        return to_num(v, float)
    if t == 'datetime':
        return dt_str(to_dt(v))
    if t in BINTYPES:
        return v if isinstance(v, bytes) else str(v).encode('utf-16-le')
    m = re.search(r'\((\d+)\)', tname)
    return fmt_str(v)[:int(m.group(1))] if m else fmt_str(v)


# ----------------------------------------------------------------------------- session

class Session:
    def __init__(self, spid):
        self.spid, self.db, self.dbname, self.in_tran, self.tran_id, self.nocount = spid, None, None, False, 0, False
        self.env, self.prepared, self.types, self.schema_version, self.objects = {}, {}, {}, None, {}

    def use(self, name, create=False):
        path = db_path(name, create)
        if not path:
            raise SqlErr(911, "Database '%s' does not exist. Make sure that the name is entered correctly." % name)
        if self.in_tran:
            self.rollback()
        if self.db:
            self.db.close()
        db = sqlite3.connect(path, timeout=60, isolation_level=None, check_same_thread=False)
        self.dbname = os.path.basename(path)[:-3]
        for fname, n, f in (
                ('objid', 1, lambda n: zlib.crc32(n.lower().encode()) & 0x7fffffff), ('db_name', 0, lambda: self.dbname),
                ('db_id', 1, lambda n: self.db_ids().get((n or '').lower())), ('object_id', 1, self.object_id),
                ('objectproperty', 2, self.objectproperty), ('getdate', 0, lambda: dt_str(datetime.datetime.now())),
                ('getutcdate', 0, lambda: dt_str(datetime.datetime.utcnow())),
                ('newid', 0, lambda: str(uuid.uuid4()).upper()),
                ('len_', 1, lambda v: None if v is None else len(fmt_str(v).rstrip(' '))),
                ('left_', 2, lambda v, n: None if v is None else fmt_str(v)[:max(int(n), 0)]),
                ('right_', 2, lambda v, n: None if v is None else fmt_str(v)[len(fmt_str(v)) - int(n):] if n > 0 else ''),
                ('charindex', 2, lambda a, b: None if a is None or b is None else
                 fmt_str(b).lower().find(fmt_str(a).lower()) + 1),
                ('dateadd', 3, dateadd), ('datediff', 3, datediff), ('cnv_', 2, cnv), ('cnv_', 3, cnv)):
            db.create_function(fname, n, f)
        db.execute('PRAGMA journal_mode=WAL')
        db.execute('PRAGMA foreign_keys=ON')
        db.executescript(SETUP)
        lit = [x.replace("'", "''") for x in (self.dbname, path)]
        db.execute("CREATE TEMP VIEW sysfiles AS SELECT '%s' AS name, '%s' AS filename, 1 AS groupid, 1 AS fileid "
                   "UNION ALL SELECT '%s_log', '%s-wal', 0, 2" % (lit[0], lit[1], lit[0], lit[1]))
        self.db, self.types, self.schema_version = db, {}, None

    def db_ids(self):
        others = sorted(n for n in db_files() if n != 'master')
        return dict([('master', 1)] + [(n, 5 + k) for k, n in enumerate(others)])

    def refresh_catalog(self):
        files = db_files()
        self.db.execute('DELETE FROM temp.sysdatabases')
        for low, dbid in self.db_ids().items():
            created = os.path.getctime(os.path.join(DATA, files[low] + '.db'))
            self.db.execute('INSERT INTO temp.sysdatabases VALUES (?,?,?)',
                            (files[low], dbid, dt_str(datetime.datetime.fromtimestamp(created))))
        self.objects = dict((name.lower(), (zlib.crc32(name.lower().encode()) & 0x7fffffff, typ)) for name, typ in
                            self.db.execute("SELECT name, type FROM main.sqlite_master WHERE type IN ('table','view') "
                                            "UNION ALL SELECT name, 'procedure' FROM main.__procs"))

    def object_id(self, name):
        parts = re.findall(r'\[((?:[^\]]|\]\])*)\]|([^.\[\]]+)', name or '')
        return self.objects.get((parts[-1][0] or parts[-1][1]).strip().lower() if parts else '', (None,))[0]

    def objectproperty(self, oid, prop):
        typ = next((typ for i, typ in self.objects.values() if i == oid), None)
        return None if typ is None else int({'isview': 'view', 'isprocedure': 'procedure', 'istable': 'table',
                                             'isusertable': 'table'}.get((prop or '').lower()) == typ)

    def coltypes(self):
        v = self.db.execute('PRAGMA schema_version').fetchone()[0]
        if v != self.schema_version:
            self.types = {}
            for tbl, col, typ, size, prec, scale in self.db.execute(
                    'SELECT tbl, col, type, size, prec, scale FROM __coltypes ORDER BY rowid'):
                self.types.setdefault(tbl.lower(), {})[col.lower()] = (typ, size, prec, scale)
            self.schema_version = v
        return self.types

    # --- transactions (the ENVCHANGE token that tells the client)
    def begin(self):
        if self.in_tran:
            return b''
        self.db.execute('BEGIN IMMEDIATE')
        self.in_tran, self.tran_id = True, self.tran_id + 1
        return envchange(8, struct.pack('<q', self.tran_id), b'')

    def end(self, commit):
        if not self.in_tran:
            raise SqlErr(3902 if commit else 3903, 'The %s TRANSACTION request has no corresponding BEGIN '
                                                   'TRANSACTION.' % ('COMMIT' if commit else 'ROLLBACK'))
        self.db.execute('COMMIT' if commit else 'ROLLBACK')
        self.in_tran = False
        return envchange(9 if commit else 10, b'', struct.pack('<q', self.tran_id))

    def rollback(self):
        return self.end(False)

    # --- statements
    def batch(self, sql, out, env=None):
        self.env = {} if env is None else env
        if TRACE:
            print('[%d %s] %s %s' % (self.spid, self.dbname, sql.strip(), repr(self.env)[:300]), file=sys.stderr)
        stmts, i = split_statements(tokenize(sql)), 0
        try:
            while i < len(stmts):
                i = self.unit(stmts, i, out, True)
        except Return:
            pass

    def unit(self, stmts, i, out, run):
        st = stmts[i]
        if st[0].up == 'IF':
            ok = run and self.scalar(st[1:], 'CASE WHEN %s THEN 1 ELSE 0 END') == 1
            i = self.unit(stmts, i + 1, out, run and ok)
            if i < len(stmts) and stmts[i][0].up == 'ELSE':
                i = self.unit(stmts, i + 1, out, run and not ok)
            return i
        if st[0].up == 'BEGIN' and len(st) == 1:
            i += 1
            while i < len(stmts) and stmts[i][0].up != 'END':
                i = self.unit(stmts, i, out, run)
            return i + 1
        if run:
            self.statement(strip_names(st), out)
        return i + 1

    def scalar(self, toks, wrap='%s'):
        sql = 'SELECT ' + wrap % render(xlate(list(toks), self))
        if 'sysdatabases' in sql.lower() or 'object' in sql.lower():
            self.refresh_catalog()
        return self.run(sql).fetchone()[0]

    def run(self, sql):
        try:
            return self.db.execute(sql, self.env)
        except sqlite3.Error as e:
            raise sqlite_error(e, sql)

    def statement(self, toks, out):
        up = toks[0].up
        if up == 'SET' and toks[1].text.startswith('@'):
            self.env[toks[1].text[1:].lower()] = self.scalar(toks[3:])
        elif up == 'SET':                               # of the SET options only NOCOUNT changes anything here
            self.nocount = toks[1].up == 'NOCOUNT' and toks[2].up == 'ON' or toks[1].up != 'NOCOUNT' and self.nocount
        elif up == 'DECLARE':
            for it in split_top(toks[1:]):
                k = next((n for n, t in enumerate(it) if t == ('o', '=')), None)
                self.env[it[0].text[1:].lower()] = self.scalar(it[k + 1:]) if k else None
        elif up == 'RETURN':
            raise Return()
        elif up in ('BEGIN', 'COMMIT', 'ROLLBACK'):
            out.append(('raw', self.begin() if up == 'BEGIN' else self.end(up == 'COMMIT')))
        elif up == 'USE':
            old = self.dbname
            self.use(toks[1].text)
            out.append(('raw', envchange(1, b_varchar(self.dbname), b_varchar(old))))
        elif up in ('EXEC', 'EXECUTE'):
            self.exec_text(toks[1:], out)
        elif up in ('CREATE', 'DROP', 'ALTER', 'BACKUP', 'RESTORE', 'TRUNCATE'):
            try:
                self.ddl(toks, out)
            except sqlite3.Error as e:
                raise sqlite_error(e, render(toks))
            self.types, self.schema_version = {}, None
        elif up not in ('PRINT', 'GO', 'END'):
            self.dml(toks, out)

    def ddl(self, toks, out):
        up, what = toks[0].up, toks[1].up
        name = toks[2].text if len(toks) > 2 else ''
        if what in ('DATABASE', 'FILELISTONLY'):
            return self.database(up, name, toks, out)
        if up == 'TRUNCATE':
            self.run('DELETE FROM "%s"' % name)
            if self.db.execute("SELECT 1 FROM sqlite_master WHERE name = 'sqlite_sequence'").fetchone():
                self.db.execute('DELETE FROM sqlite_sequence WHERE name = ?', (name,))
        elif up == 'CREATE' and what == 'TABLE':
            create_table(toks, self)
        elif up == 'ALTER' and what == 'TABLE':
            alter_table(toks, self)
        elif up == 'CREATE' and what in ('PROCEDURE', 'PROC', 'VIEW'):
            k = next(n for n, t in enumerate(toks) if t.up == 'AS')
            if what == 'VIEW':
                self.run('CREATE VIEW "%s" AS %s' % (name, render(xlate(toks[k + 1:], self))))
            else:
                self.db.execute('INSERT OR REPLACE INTO __procs VALUES (?,?,?)',
                                (name, render(toks[3:k]).strip('() '), render(toks[k + 1:])))
        elif up == 'CREATE' and 'INDEX' in [t.up for t in toks[1:4]]:
            ts = [t for t in toks if t.up not in ('CLUSTERED', 'NONCLUSTERED')]
            k = next(n for n, t in enumerate(ts) if t.up == 'ON')
            self.run('CREATE %sINDEX "%s_%s" ON "%s" %s' % ('UNIQUE ' if ts[1].up == 'UNIQUE' else '', ts[k + 1].text,
                                                          ts[k - 1].text, ts[k + 1].text,
                                                          render(ts[k + 2:close_paren(ts, k + 2) + 1])))
        elif up == 'DROP' and what in ('TABLE', 'VIEW', 'PROCEDURE', 'PROC', 'INDEX'):
            for n in [n for n in split_top(toks[2:]) if n]:
                n = n[2:] if n[0].up == 'IF' else n
                parts = [t.text for t in n if t.kind in ('w', 'q') and t.up != 'ON']
                if what == 'INDEX':
                    self.run('DROP INDEX "%s_%s"' % ((parts[-1], parts[0]) if len(n) > 1 and n[1].up == 'ON' else
                                                     tuple(parts[-2:])))
                elif what in ('PROCEDURE', 'PROC'):
                    if not self.db.execute('DELETE FROM __procs WHERE name = ?', (parts[-1],)).rowcount:
                        raise SqlErr(3701, "Cannot drop the procedure '%s', because it does not exist or you do "
                                           "not have permission." % parts[-1])
                else:
                    self.run('DROP %s "%s"' % (what, parts[-1]))
                    self.db.execute('DELETE FROM __coltypes WHERE tbl = ?', (parts[-1],))
        elif up != 'ALTER':
            raise SqlErr(102, "Incorrect syntax near '%s'." % toks[1].text)
        out.append(('done', 0, 0, 0))

    def database(self, up, name, toks, out):
        disk = next((t.text for t in toks if t.kind == 's'), '')
        if up == 'CREATE':
            if db_path(name):
                raise SqlErr(1801, "Database '%s' already exists. Choose a different database name." % name)
            db_path(name, True)
        elif up == 'DROP':
            path = db_path(name)
            if not path or name.lower() == self.dbname.lower():
                raise SqlErr(3701 if not path else 3702, "Cannot drop the database '%s', because it does not exist "
                                                         "or it is currently in use." % name)
            for suffix in ('', '-wal', '-shm'):
                if os.path.exists(path + suffix):
                    os.remove(path + suffix)
        elif up == 'BACKUP':
            if not db_path(name):
                raise SqlErr(911, "Database '%s' does not exist." % name)
            src, dst = sqlite3.connect(db_path(name)), sqlite3.connect(disk)
            src.backup(dst)
            dst.close(), src.close()
        elif up == 'RESTORE' and not os.path.exists(disk):
            raise SqlErr(3201, "Cannot open backup device '%s'. Operating system error 2." % disk)
        elif up == 'RESTORE' and toks[1].up == 'FILELISTONLY':
            logical = os.path.splitext(os.path.basename(disk))[0]
            cols = [mkcol(n, t, s) for n, t, s in (('LogicalName', 'nvarchar', 128), ('PhysicalName', 'nvarchar', 260),
                                                    ('Type', 'char', 1))]
            out += [('rows', cols, [(logical, disk, 'D'), (logical + '_log', disk + '-log', 'L')]),
                    ('done', 0x10, 0xc1, 2)]
            return
        elif up == 'RESTORE':
            if db_path(name) and not any(t.up == 'REPLACE' for t in toks):
                raise SqlErr(1834, "Database '%s' already exists." % name)
            shutil.copyfile(disk, os.path.join(DATA, name + '.db'))
        out.append(('done', 0, 0, 0))                  # ALTER DATABASE: file names mean nothing here

    def exec_text(self, toks, out):
        """EXEC [@r =] name args  /  EXEC sp_executesql N'...', N'decl', @p = v"""
        ret = toks[0].text[1:].lower() if toks[1:2] == [('o', '=')] else None
        toks = toks[2:] if ret else toks
        pos, named = [], {}
        for a in [a for a in split_top(toks[1:]) if a]:
            a = a[:-1] if a[-1].up in ('OUTPUT', 'OUT') else a
            if len(a) > 2 and a[0].text.startswith('@') and a[1] == ('o', '='):
                named[a[0].text[1:].lower()] = self.scalar(a[2:])
            else:
                pos.append(self.scalar(a))
        saved = self.env
        if toks[0].text.lower() == 'sp_executesql':
            self.batch(pos[0], out, named)
        else:
            self.call(toks[0].text, pos, named, out)
        self.env = saved
        if ret:
            self.env[ret] = 0

    def call(self, name, pos, named, out):
        row = self.db.execute('SELECT params, body FROM __procs WHERE name = ?', (name.split('.')[-1],)).fetchone()
        if not row:
            raise SqlErr(2812, "Could not find stored procedure '%s'." % name)
        env = {}
        for n, it in enumerate(p for p in split_top(tokenize(row[0])) if p):
            pname, k = it[0].text[1:].lower(), next((m for m, t in enumerate(it) if t == ('o', '=')), None)
            env[pname] = named[pname] if pname in named else pos[n] if n < len(pos) else self.scalar(it[k + 1:]) \
                if k else None
        self.batch(row[1], out, env)

    def dml(self, toks, out):
        up, toks = toks[0].up, list(toks)
        if up == 'DELETE':                              # DELETE X WHERE / DELETE * FROM X / DELETE X.* FROM X
            del toks[1:2 if toks[1] == ('o', '*') else 4 if toks[2:4] == [DOT, ('o', '*')] else 1]
            toks[1:1] = [] if toks[1].up == 'FROM' else [T('w', 'FROM')]
        elif up == 'INSERT' and toks[1].up != 'INTO':
            toks.insert(1, T('w', 'INTO'))
        elif up == 'UPDATE':
            toks = update_from(toks)
        elif up == 'SELECT':
            toks = select_assign(toks)
        x = xlate(toks, self)
        sql = render(x)
        if re.search(r'sysdatabases|object_id|objectproperty', sql, re.I):
            self.refresh_catalog()
        cur = self.run(sql)
        if cur.description is None:
            cmd = {'INSERT': 0xc3, 'DELETE': 0xc4, 'UPDATE': 0xc5}.get(up, 0)
            out.append(('done', 0 if self.nocount or not cmd else 0x10, cmd, max(cur.rowcount, 0)))
            return
        rows = cur.fetchall()
        out += [('rows', self.result_columns(x, [d[0] for d in cur.description], rows), rows),
                ('done', 0 if self.nocount else 0x10, 0xc1, len(rows))]

    def result_columns(self, toks, names, rows):
        """SQL Server types of a result: from the side table of the tables the statement names, else from values."""
        types, aliases, tables = self.coltypes(), {}, []
        for i, t in enumerate(toks[:-1]):
            if t.up in ('FROM', 'JOIN', 'UPDATE', 'INTO') and is_name(toks[i + 1]):
                tables.append(toks[i + 1].text.lower())
                j = i + 2 + (i + 2 < len(toks) and toks[i + 2].up == 'AS')
                if j < len(toks) and is_name(toks[j]):
                    aliases[toks[j].text.lower()] = tables[-1]
        items, cols = select_items(toks), []
        for n, name in enumerate(names):
            q, c, *hint = items.get(name.lower(), (None, name))
            found = hint[0] + (None,) * (5 - len(hint[0])) if hint else None
            for tb in ([aliases.get(q.lower(), q.lower())] if q else []) + tables + list(types):
                if not found and c and c.lower() in types.get(tb, {}):
                    found = types[tb][c.lower()] + (tb,)
            col = mkcol('' if not re.match(r'^[\w@#$ ]+$', name) else name,
                        *(found or CATALOG.get((c or '').lower(), ())))
            col['table'] = found[-1] if found else tables[0] if tables else None
            if not found and (c or '').lower() not in CATALOG:
                col['type'] = infer([r[n] for r in rows])
            cols.append(col)
        return cols


def mkcol(name, typ='nvarchar', size=None, prec=None, scale=None, table=None):
    size = size if size is not None else 4000 if typ in ('nvarchar', 'varchar', 'varbinary') else 1
    return {'name': name, 'type': typ, 'size': size, 'prec': prec, 'scale': scale, 'table': table}


def select_items(toks):
    """alias or column name -> (qualifier, column) or (None, None, type) for the outer select list."""
    out = {}
    if toks[0].up != 'SELECT':
        return out
    end = top_level(toks, lambda t: t.up == 'FROM')
    for it in split_top([t for t in toks[1:end] if t.up not in ('DISTINCT', 'ALL')]):
        alias = None
        if len(it) >= 2 and is_name(it[-1]) and (it[-2].up == 'AS' or it[-2] == RP or is_name(it[-2])):
            alias, it = it[-1].text, it[:-2] if it[-2].up == 'AS' else it[:-1]
        key, simple = (alias or render(it)).lower(), len(it) <= 3
        first = it[0].text.lower() if it and it[0].kind == 'w' else ''
        hint = ('datetime',) if first in ('getdate', 'getutcdate', 'dateadd') else ('decimal', 38, 38, 0) \
            if first == 'last_insert_rowid' else (norm_type(it[2].text.split('(')[0]),) if first == 'cnv_' else None
        if hint:
            out[key] = (None, None, hint)
        if len(it) >= 4 and first in ('max', 'min', 'ifnull') and it[1] == LP:
            it = split_top(it[2:-1])[0]
        ref = (None, it[0].text) if len(it) == 1 and is_name(it[0]) else (it[0].text, it[2].text) \
            if len(it) == 3 and it[1] == DOT and is_name(it[2]) else None
        if ref:
            out[(alias or ref[1]).lower() if simple else key] = ref
    return out


def select_assign(toks):
    """SELECT Owner = SysUsers.Name ... -> SELECT SysUsers.Name AS Owner ..."""
    end, body = top_level(toks, lambda t: t.up == 'FROM'), []
    for it in split_top(toks[1:end]):
        if len(it) > 2 and is_name(it[0]) and it[1] == ('o', '='):
            it = it[2:] + [T('w', 'AS'), it[0]]
        body += ([COMMA] if body else []) + it
    return toks[:1] + body + toks[end:]


def update_from(toks):
    """UPDATE A SET A.c = B.c FROM A INNER JOIN B ON cond WHERE w -> UPDATE A SET c = B.c FROM B WHERE (cond) AND (w)"""
    target, out, depth, i, setting = toks[1].text.lower(), [], 0, 0, False
    while i < len(toks):
        t = toks[i]
        depth += (t == LP) - (t == RP)
        setting = setting or depth == 0 and t.up == 'SET'
        if depth == 0 and t.up in ('FROM', 'WHERE'):
            setting = False
        if setting and depth == 0 and t.text.lower() == target and toks[i + 1:i + 2] == [DOT] and (
                toks[i - 1].up == 'SET' or toks[i - 1] == COMMA):
            i += 2
            continue
        if depth == 0 and t.up == 'FROM' and i + 1 < len(toks) and toks[i + 1].text.lower() == target:
            rest = toks[i + 2:]
            j = top_level(rest, lambda r: r.up not in ('INNER', 'LEFT', 'OUTER'))
            if j == len(rest) or rest[j].up != 'JOIN':
                return out + rest
            rest = rest[j + 1:]
            on = next(n for n, r in enumerate(rest) if r.up == 'ON')
            stop = top_level(rest, lambda r: r.up in ('WHERE', 'INNER', 'LEFT', 'JOIN'), on + 1)
            cond, tail = rest[on + 1:stop], rest[stop:]
            where = [T('w', 'WHERE'), LP] + cond + [RP, T('w', 'AND'), LP] + tail[1:] + [RP] \
                if tail and tail[0].up == 'WHERE' else tail + [T('w', 'WHERE')] + cond
            return out + [T('w', 'FROM')] + rest[:on] + where
        out.append(t)
        i += 1
    return out


ERRORS = [(r'no such table: (?:\w+\.)?(.*)', 208, "Invalid object name '%s'."),
          (r'(?:no such column: |table \S+ has no column named )(?:\w+\.)?(.*)', 207, "Invalid column name '%s'."),
          (r'UNIQUE constraint failed: (\w+)\.', 2627, "Violation of PRIMARY KEY constraint. Cannot insert duplicate "
                                                       "key in object 'dbo.%s'."),
          (r'NOT NULL constraint failed: (\w+\.\w+)', 515, "Cannot insert the value NULL into column '%s'; column "
                                                           "does not allow nulls."),
          (r'(?:table|view|index) "?([^" ]+)"? already exists', 2714, "There is already an object named '%s' in the "
                                                                      "database."),
          (r'(FOREIGN KEY) constraint failed', 547, 'The statement conflicted with a %s constraint.'),
          (r'You did not supply a value for binding parameter :(\w+)', 137, 'Must declare the scalar variable "@%s".'),
          (r'near "(.*)": syntax error', 102, "Incorrect syntax near '%s'."),
          (r'(incomplete input)', 102, 'Incorrect syntax: %s.'),
          (r'database is (locked)', 1222, 'Lock request time out period exceeded (database %s).')]


def sqlite_error(e, sql):
    if TRACE:
        print('   error: %s in %s' % (e, sql), file=sys.stderr)
    for pattern, num, text in ERRORS:
        m = re.match(pattern, str(e))
        if m:
            return SqlErr(num, text % m.group(1))
    return SqlErr(50000, str(e))


# ----------------------------------------------------------------------------- token stream out

def envchange(kind, new, old):
    if kind in (7, 8, 9, 10):                           # binary values carry a length byte
        new, old = bytes([len(new)]) + new, bytes([len(old)]) + old
    body = bytes([kind]) + new + old
    return b'\xe3' + struct.pack('<H', len(body)) + body


def error_items(e):
    """An exception as ERROR token (with the DONE that ends the request)."""
    if isinstance(e, sqlite3.Error):
        e = sqlite_error(e, '')
    elif not isinstance(e, SqlErr):                    # a form this stand-in does not know
        traceback.print_exc()
        e = SqlErr(50000, 'SQL Server stand-in: %s: %s' % (type(e).__name__, e))
    body = struct.pack('<iBB', e.num, 1, 16) + us_varchar(str(e)) + b_varchar('localhost') + b'\x00' + \
        struct.pack('<i', 1)
    return [('raw', b'\xaa' + struct.pack('<H', len(body)) + body), ('done', 2, 0, 0)]


def stream(items, proc=False):
    """Tokens out; every DONE but the last carries DONE_MORE; inside an RPC they are DONEINPROC."""
    last, out = max([n for n, it in enumerate(items) if it[0] == 'done'] or [-1]), []
    for n, it in enumerate(items):
        if it[0] == 'raw':
            out.append(it[1])
        elif it[0] == 'done':
            out.append((b'\xff' if proc else b'\xfd') + struct.pack('<HHQ', it[1] | (n != last), it[2], it[3]))
        else:
            cols, rows, encoded = it[1], it[2], []
            for k, c in enumerate(cols):
                vals = [r[k] for r in rows]
                if c['type'] in ('nvarchar', 'varchar', 'varbinary') and (c['size'] > 4000 or any(
                        v is not None and len(v if isinstance(v, (str, bytes)) else fmt_str(v)) > c['size']
                        for v in vals)):
                    c['size'] = -1                      # (max)
                try:
                    encoded.append([encode(c, v) for v in vals])
                except (ValueError, TypeError, OverflowError, SqlErr, decimal.InvalidOperation):
                    c.update(type='nvarchar', size=-1)  # a value the declared type can't hold
                    encoded.append([encode(c, v) for v in vals])
            out.append(b'\x81' + struct.pack('<H', len(cols)) + b''.join(
                struct.pack('<IH', 0, 0x0005) + typeinfo(c) + b_varchar(c['name']) for c in cols))
            out += [b'\xd1' + b''.join(col[r] for col in encoded) for r in range(len(rows))]
    return b''.join(out)


# ----------------------------------------------------------------------------- connection

PROCIDS = {10: 'sp_executesql', 11: 'sp_prepare', 12: 'sp_execute', 13: 'sp_prepexec', 15: 'sp_unprepare'}


class Handler(socketserver.BaseRequestHandler):
    spids = [50]

    def setup(self):
        with LOCK:
            self.spids[0] += 1
            self.s = Session(self.spids[0])
        self.packet_size, self.login_db = 4096, 'master'

    def recv(self, n):
        buf = b''
        while len(buf) < n:
            chunk = self.request.recv(n - len(buf))
            if not chunk:
                raise ConnectionError()
            buf += chunk
        return buf

    def send(self, payload):
        size, out = self.packet_size - 8, []
        chunks = [payload[i:i + size] for i in range(0, len(payload), size)] or [b'']
        for n, c in enumerate(chunks):
            out.append(struct.pack('>BBHHBB', 4, n == len(chunks) - 1, len(c) + 8, self.s.spid, (n + 1) % 256, 0) + c)
        self.request.sendall(b''.join(out))

    def handle(self):
        try:
            while True:
                data, status = b'', 0
                while not status & 1:                   # a message: packets up to the one marked end-of-message
                    head = self.recv(8)
                    kind, status = head[0], status | head[1]
                    data += self.recv(struct.unpack('>H', head[2:4])[0] - 8)
                if status & 0x18:                       # reset connection (a pooled connection is reused)
                    if self.s.in_tran:
                        self.s.rollback()
                    if self.s.dbname.lower() != self.login_db.lower():
                        self.s.use(self.login_db, True)
                    self.s.nocount, self.s.prepared = False, {}
                try:
                    self.dispatch(kind, data)
                except (ConnectionError, OSError):
                    raise
                except Exception as e:
                    self.send(stream(error_items(e)))
        except (ConnectionError, OSError):
            pass
        finally:
            if self.s.db:
                self.s.db.close()

    def dispatch(self, kind, data):
        if kind == 0x12:                        # PRELOGIN: version 9.0, encryption not supported, no MARS
            self.send(b'\x00\x00\x15\x00\x06\x01\x00\x1b\x00\x01\x02\x00\x1c\x00\x01\x04\x00\x1d\x00\x01\xff'
                      b'\x09\x00\x13\x88\x00\x00\x02\x00\x00')
        elif kind == 0x10:
            self.send(self.login(data))
        elif kind == 0x06:                      # attention: the answer was sent already
            self.send(b'\xfd' + struct.pack('<HHQ', 0x20, 0, 0))
        elif kind == 0x03:
            self.send(self.rpc(data))
        else:
            out = []
            try:
                if kind == 0x01:
                    r = Reader(data)
                    self.s.batch(data[r.p:].decode('utf-16-le'), out)
                else:
                    self.transaction(Reader(data), out)
            except Exception as e:
                out += error_items(e)
            self.send(stream(out if any(it[0] == 'done' for it in out) else out + [('done', 0, 0, 0)]))

    def login(self, data):
        o, n = struct.unpack('<HH', data[68:72])
        self.packet_size = max(512, min(struct.unpack('<I', data[8:12])[0] or 4096, 32767))
        self.login_db = data[o:o + n * 2].decode('utf-16-le') or 'master'
        try:
            self.s.use(self.login_db, True)
        except Exception as e:
            return b''.join(it[1] for it in error_items(SqlErr(4060, 'Cannot open database "%s" requested by the '
                                                                     'login. %s' % (self.login_db, e)))[:1]) + \
                b'\xfd' + struct.pack('<HHQ', 2, 0, 0)
        ack = b'\x01\x74\x00\x00\x04' + b_varchar('Microsoft SQL Server') + b'\x09\x00\x13\x88'
        return (envchange(1, b_varchar(self.s.dbname), b_varchar('master')) + envchange(7, COLL, b'')
                + envchange(4, b_varchar(str(self.packet_size)), b_varchar('4096'))
                + b'\xad' + struct.pack('<H', len(ack)) + ack + b'\xfd' + struct.pack('<HHQ', 0, 0, 0))

    def transaction(self, r, out):
        """Transaction-manager request: 5 begin, 7 commit, 8 rollback (7 and 8 may begin the next one)."""
        req = r.u(2)
        if req == 5:
            out.append(('raw', self.s.begin()))
        elif req in (7, 8):
            r.take(r.u(1) * 2)
            flags = r.u(1) if r.p < len(r.d) else 0
            out.append(('raw', self.s.end(req == 7)))
            if flags & 1:
                out.append(('raw', self.s.begin()))
        else:
            raise SqlErr(8509, 'Distributed transactions are not supported by this stand-in.')
        out.append(('done', 0, 0, 0))

    def rpc(self, data):
        s, r, result = self.s, Reader(data), []
        while r.p < len(r.d):
            n = r.u(2)
            name = PROCIDS.get(r.u(2), 'sp_?') if n == 0xffff else r.ustr(n)
            r.u(2)
            params, out, retvals = [], [], b''
            while r.p < len(r.d) and r.d[r.p] not in (0x80, 0xff):
                params.append(r.param())
            r.p += 1
            try:
                pos, lname = [p[1] for p in params], name.lower().split('.')[-1]
                if lname == 'sp_executesql':
                    s.batch(pos[0], out, dict(params[2:]))
                elif lname in ('sp_prepare', 'sp_prepexec'):
                    handle = len(s.prepared) + 1
                    s.prepared[handle] = pos[2]
                    retvals = (b'\xac\x00\x00' + b_varchar('@' + params[0][0]) + b'\x01' + struct.pack('<IH', 0, 5)
                               + b'\x26\x04\x04' + struct.pack('<i', handle))
                    if lname == 'sp_prepexec':
                        s.batch(pos[2], out, dict(params[3:]))
                elif lname == 'sp_execute':
                    s.batch(s.prepared[pos[0]], out, dict(params[1:]))
                elif lname != 'sp_unprepare':
                    s.call(name, [v for k, v in params if not k], dict(p for p in params if p[0]), out)
                status = 0
            except Exception as e:
                out, status = out + error_items(e)[:1], 2
            body = stream(out + [('done', 0, 0, 0)], proc=True)[:-13]    # the last DONE becomes DONEPROC
            if status == 0:
                body += b'\x79' + struct.pack('<i', 0) + retvals
            result.append(body + b'\xfe' + struct.pack('<HHQ', status, 0xe0, 0))
        for n in range(len(result) - 1):                # several RPCs in one request: DONE_MORE on all but the last
            result[n] = result[n][:-12] + bytes([result[n][-12] | 1]) + result[n][-11:]
        return b''.join(result)


class Server(socketserver.ThreadingTCPServer):
    daemon_threads = allow_reuse_address = True


def main():
    global DATA, TRACE
    ap = argparse.ArgumentParser(description='SQL Server stand-in (TDS over SQLite files)')
    ap.add_argument('--port', type=int, default=int(os.environ.get('SPI_SQL_PORT', 14333)))
    ap.add_argument('--data', default='.')
    ap.add_argument('--trace', action='store_true', help='print every batch and error to stderr')
    a = ap.parse_args()
    DATA, TRACE = os.path.abspath(a.data), a.trace
    os.makedirs(DATA, exist_ok=True)
    db_path('master', True)
    print('SQL Server stand-in on 127.0.0.1:%d, data in %s' % (a.port, DATA), file=sys.stderr)
    Server(('127.0.0.1', a.port), Handler).serve_forever()


if __name__ == '__main__':
    main()
