// Stand-in for Microsoft SQL Server (no such server can be had here): TDS 7.4 on 127.0.0.1 for
// Mono's SqlClient — pre-login, TLS inside TDS when the client asks for encryption, login (any
// user), SQL batches, RPC calls (stored procedures, sp_executesql and the parameter query of
// SqlCommandBuilder.DeriveParameters), result sets and errors as SQL errors. The SQL work is
// handed on to PostgreSQL through the served npm package pg: a procedure call runs the
// PostgreSQL function of that name with its parameters by name, a statement runs as given with
// [names], N'…' and @parameters made to run, in the database the login names, in lower case as
// unquoted names are in PostgreSQL ("master" is PostgreSQL's "postgres"). BACKUP and RESTORE
// go to pg_dump and pg_restore.
// node server.js [PORT]     PostgreSQL as PGHOST / PGPORT / PGUSER say (default: local socket)
'use strict';
const net = require('net');
const tls = require('tls');
const fs = require('fs');
const os = require('os');
const { Duplex } = require('stream');
const { execFile } = require('child_process');
const pg = require('pg');

const port = Number(process.argv[2] || 1433);
const certDir = process.env.SQL_CERT_DIR || '/var/lib/alretix-test-certs';
let secureContext; // made at the first encrypted connection
for (const oid of [1082, 1114, 1184]) pg.types.setTypeParser(oid, (v) => v);

// ---- writing tokens ----
const ucs = (s) => Buffer.from(String(s), 'utf16le');
const bvar = (s) => Buffer.concat([Buffer.from([String(s).length]), ucs(s)]);
const usvar = (s) => { const b = Buffer.alloc(2); b.writeUInt16LE(String(s).length); return Buffer.concat([b, ucs(s)]); };
const u16 = (n) => { const b = Buffer.alloc(2); b.writeUInt16LE(n); return b; };
const u32 = (n) => { const b = Buffer.alloc(4); b.writeUInt32LE(n >>> 0); return b; };
const collation = Buffer.from([0x09, 0x04, 0xd0, 0x00, 0x34]); // Latin1_General_CI_AS
const withLength = (token, body) => Buffer.concat([Buffer.from([token]), u16(body.length), body]);

function envChange(type, value, old) {
  return withLength(0xe3, Buffer.concat([Buffer.from([type]), bvar(value), bvar(old)]));
}
function done(token, status, count) {
  const b = Buffer.alloc(13);
  b[0] = token; b.writeUInt16LE(status, 1); b.writeBigUInt64LE(BigInt(count || 0), 5);
  return b;
}
function errorToken(message) {
  return withLength(0xaa, Buffer.concat([u32(50000), Buffer.from([1, 16]), usvar(message), bvar('ServerHost01'), bvar(''), u32(1)]));
}

// Column kinds: bit, smallint, int, bigint, float, decimal, datetime, nvarchar, varbinary.
const kindOfOid = { 16: 'bit', 21: 'smallint', 23: 'int', 26: 'int', 20: 'bigint', 700: 'float', 701: 'float',
  1700: 'decimal', 1082: 'datetime', 1114: 'datetime', 1184: 'datetime', 17: 'varbinary' };
function typeInfo(col) {
  switch (col.kind) {
    case 'bit': return Buffer.from([0x68, 1]);
    case 'smallint': return Buffer.from([0x26, 2]);
    case 'int': return Buffer.from([0x26, 4]);
    case 'bigint': return Buffer.from([0x26, 8]);
    case 'float': return Buffer.from([0x6d, 8]);
    case 'decimal': return Buffer.from([0x6c, 17, 38, col.scale]);
    case 'datetime': return Buffer.from([0x6f, 8]);
    case 'varbinary': return Buffer.from([0xa5, 0xff, 0xff]);
    default: return Buffer.concat([Buffer.from([0xe7, 0xff, 0xff]), collation]);
  }
}
function plp(data) {
  if (data === null) return Buffer.from([0xff, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff]);
  const total = Buffer.alloc(8); total.writeBigUInt64LE(BigInt(data.length));
  return Buffer.concat(data.length ? [total, u32(data.length), data, u32(0)] : [total, u32(0)]);
}
function value(col, v) {
  if (v === null || v === undefined) {
    return col.kind === 'nvarchar' || col.kind === 'varbinary' ? plp(null) : Buffer.from([0]);
  }
  switch (col.kind) {
    case 'bit': return Buffer.from([1, v ? 1 : 0]);
    case 'smallint': { const b = Buffer.alloc(3); b[0] = 2; b.writeInt16LE(Number(v), 1); return b; }
    case 'int': { const b = Buffer.alloc(5); b[0] = 4; b.writeInt32LE(Number(v), 1); return b; }
    case 'bigint': { const b = Buffer.alloc(9); b[0] = 8; b.writeBigInt64LE(BigInt(v), 1); return b; }
    case 'float': { const b = Buffer.alloc(9); b[0] = 8; b.writeDoubleLE(Number(v), 1); return b; }
    case 'decimal': {
      const s = String(v); const negative = s.startsWith('-');
      const [whole, fraction = ''] = s.replace('-', '').split('.');
      const b = Buffer.alloc(18); b[0] = 17; b[1] = negative ? 0 : 1;
      let n = BigInt(whole + fraction.padEnd(col.scale, '0').slice(0, col.scale));
      for (let i = 0; i < 16; i++) { b[2 + i] = Number(n & 0xffn); n >>= 8n; }
      return b;
    }
    case 'datetime': {
      const m = /^(\d{4})-(\d\d)-(\d\d)(?:[ T](\d\d):(\d\d):(\d\d)(\.\d+)?)?/.exec(String(v));
      const day = Date.UTC(+m[1], +m[2] - 1, +m[3]);
      const ms = ((+(m[4] || 0) * 60 + +(m[5] || 0)) * 60 + +(m[6] || 0)) * 1000 + Math.round(Number(m[7] || 0) * 1000);
      const b = Buffer.alloc(9); b[0] = 8;
      b.writeInt32LE(Math.round((day - Date.UTC(1900, 0, 1)) / 86400000), 1);
      b.writeUInt32LE(Math.round(ms * 0.3), 5);
      return b;
    }
    case 'varbinary': return plp(Buffer.from(v));
    default: return plp(ucs(typeof v === 'object' && !(v instanceof Date) ? JSON.stringify(v) : v));
  }
}
function resultSet(cols, rows) {
  const parts = [Buffer.from([0x81]), u16(cols.length)];
  for (const col of cols) parts.push(u32(0), u16(0x0001), typeInfo(col), bvar(col.name));
  for (const row of rows) { parts.push(Buffer.from([0xd1])); cols.forEach((c, i) => parts.push(value(c, row[i]))); }
  return Buffer.concat(parts);
}
function columnsOf(fields, rows) {
  return fields.map((f, i) => {
    const col = { name: f.name, kind: kindOfOid[f.dataTypeID] || 'nvarchar', scale: 0 };
    if (col.kind === 'decimal') {
      col.scale = f.dataTypeModifier >= 4 ? (f.dataTypeModifier - 4) & 0xffff
        : Math.min(20, Math.max(0, ...rows.map((r) => (String(r[i] ?? '').split('.')[1] || '').length)));
    }
    return col;
  });
}

// ---- reading requests ----
class Reader {
  constructor(buf, pos = 0) { this.buf = buf; this.pos = pos; }
  u8() { return this.buf[this.pos++]; }
  u16() { const v = this.buf.readUInt16LE(this.pos); this.pos += 2; return v; }
  u32() { const v = this.buf.readUInt32LE(this.pos); this.pos += 4; return v; }
  bytes(n) { const v = this.buf.subarray(this.pos, this.pos + n); this.pos += n; return v; }
  text(chars) { return this.bytes(chars * 2).toString('utf16le'); }
  more() { return this.pos < this.buf.length; }
  plp() {
    const total = this.buf.readBigUInt64LE(this.pos); this.pos += 8;
    if (total === 0xffffffffffffffffn) return null;
    const chunks = [];
    for (let n = this.u32(); n > 0; n = this.u32()) chunks.push(this.bytes(n));
    return Buffer.concat(chunks);
  }
}
const pad = (n, w = 2) => String(n).padStart(w, '0');
function dateText(days, ms) {
  const d = new Date(Date.UTC(1900, 0, 1) + days * 86400000 + ms);
  return `${d.getUTCFullYear()}-${pad(d.getUTCMonth() + 1)}-${pad(d.getUTCDate())} ${pad(d.getUTCHours())}:${pad(d.getUTCMinutes())}:${pad(d.getUTCSeconds())}.${pad(d.getUTCMilliseconds(), 3)}`;
}
// One RPC parameter's TYPE_INFO and value, as the client sends them.
function readParameterValue(r) {
  const type = r.u8();
  switch (type) {
    case 0x26: case 0x68: case 0x6d: case 0x6f: case 0x24: {
      r.u8(); const len = r.u8(); if (len === 0) return null;
      const b = r.bytes(len);
      if (type === 0x68) return b[0] !== 0;
      if (type === 0x6d) return len === 8 ? b.readDoubleLE(0) : b.readFloatLE(0);
      if (type === 0x24) return b.toString('hex');
      if (type === 0x6f) return len === 8 ? dateText(b.readInt32LE(0), b.readUInt32LE(4) / 0.3) : dateText(b.readUInt16LE(0), b.readUInt16LE(2) * 60000);
      return len === 1 ? b[0] : len === 2 ? b.readInt16LE(0) : len === 4 ? b.readInt32LE(0) : b.readBigInt64LE(0).toString();
    }
    case 0x6a: case 0x6c: {
      r.u8(); r.u8(); const scale = r.u8(); const len = r.u8(); if (len === 0) return null;
      const sign = r.u8(); let n = 0n; const b = r.bytes(len - 1);
      for (let i = b.length - 1; i >= 0; i--) n = (n << 8n) | BigInt(b[i]);
      const s = n.toString().padStart(scale + 1, '0');
      return (sign ? '' : '-') + (scale ? s.slice(0, -scale) + '.' + s.slice(-scale) : s);
    }
    case 0x2a: {
      const scale = r.u8(); const len = r.u8(); if (len === 0) return null;
      const b = r.bytes(len); const tlen = len - 3;
      let t = 0; for (let i = tlen - 1; i >= 0; i--) t = t * 256 + b[i];
      const days = b[tlen] | (b[tlen + 1] << 8) | (b[tlen + 2] << 16);
      return dateText(days - 693595, Math.round((t / 10 ** scale) * 1000));
    }
    case 0x28: {
      const len = r.u8(); if (len === 0) return null;
      const b = r.bytes(3); return dateText((b[0] | (b[1] << 8) | (b[2] << 16)) - 693595, 0).slice(0, 10);
    }
    case 0xe7: case 0xef: case 0xa7: case 0xaf: case 0xa5: case 0xad: {
      const max = r.u16(); const isText = type !== 0xa5 && type !== 0xad;
      if (isText) r.bytes(5);
      let b;
      if (max === 0xffff) b = r.plp();
      else { const len = r.u16(); b = len === 0xffff ? null : r.bytes(len); }
      if (b === null || !isText) return b;
      return type === 0xe7 || type === 0xef ? b.toString('utf16le') : b.toString('latin1');
    }
    default: throw new Error(`Parameter type 0x${type.toString(16)} is not supported by the stand-in`);
  }
}

// T-SQL as the code writes it, made to run in PostgreSQL: [names], the schema dbo, N'…', the
// SET options that SqlClient adds, and @parameters ($1, $2 … in the order of names).
function translate(sql, names) {
  sql = sql.replace(/\bSET\s+(FMTONLY|NO_BROWSETABLE|NOCOUNT|XACT_ABORT|ARITHABORT|QUOTED_IDENTIFIER|ANSI_\w+|CONCAT_NULL_YIELDS_NULL|IMPLICIT_TRANSACTIONS|NUMERIC_ROUNDABORT)\s+(ON|OFF)\s*;?/gi, '');
  return sql.replace(/\$\$[\s\S]*?\$\$|(?:\[dbo\]|\bdbo)\s*\.|N?'(?:[^']|'')*'|\[((?:[^\]]|\]\])*)\]|@(\w+)/g, (m, bracket, param) => {
    if (m.startsWith('$$')) return m;
    if (/^\[?dbo/i.test(m)) return '';
    if (m.startsWith("N'")) return m.slice(1);
    if (m.startsWith("'")) return m;
    if (bracket !== undefined) return ident(bracket.replace(/\]\]/g, ']'));
    const i = names ? names.indexOf(param.toLowerCase()) : -1;
    return i >= 0 ? '$' + (i + 1) : m;
  });
}
const ident = (name) => (/^[A-Za-z_][A-Za-z0-9_]*$/.test(name) ? name : '"' + name.replace(/"/g, '""') + '"');
const unbracket = (name) => name.replace(/^\[(.*)\]$/, '$1').replace(/\]\]/g, ']');
const databaseOf = (name) => (name.toLowerCase() === 'master' ? 'postgres' : name.toLowerCase());
const postgres = { user: process.env.PGUSER || os.userInfo().username, host: process.env.PGHOST || '/var/run/postgresql' };
// pg_dump / pg_restore of PostgreSQL with the stand-in's login.
const run = (program, args) => new Promise((resolve, reject) => execFile(program, args,
  { env: { ...process.env, PGUSER: postgres.user, PGHOST: postgres.host } },
  (error, out, err) => (error ? reject(new Error(err || error.message)) : resolve())));
const lastPart = (name) => unbracket(name.split('.').pop());

// ---- one client connection ----
class Session {
  constructor(socket) {
    this.socket = socket;
    this.send = (b) => socket.write(b);
    this.packetSize = 4096;
    this.pending = [];
    this.queue = Promise.resolve();
    socket.on('data', (d) => this.received(d));
    socket.on('error', () => {});
    socket.on('close', () => this.db && this.db.end().catch(() => {}));
  }
  received(data) {
    this.pending.push(data);
    let buf = Buffer.concat(this.pending);
    while (buf.length >= 8 && buf.length >= buf.readUInt16BE(2)) {
      const len = buf.readUInt16BE(2);
      const type = buf[0]; const last = buf[1] & 1;
      (this.message || (this.message = [])).push(buf.subarray(8, len));
      buf = buf.subarray(len);
      if (last) {
        const payload = Buffer.concat(this.message); this.message = null;
        this.queue = this.queue.then(() => this.handle(type, payload)).catch((e) => this.reply([errorToken(e.message), done(0xfd, 2, 0)]));
      }
    }
    this.pending = buf.length ? [buf] : [];
  }
  reply(tokens) {
    const payload = Buffer.concat(tokens); const out = []; let off = 0; let id = 1;
    do {
      const n = Math.min(this.packetSize - 8, payload.length - off);
      const h = Buffer.from([4, off + n >= payload.length ? 1 : 0, 0, 0, 0, 0x33, id++ & 0xff, 0]);
      h.writeUInt16BE(n + 8, 2); out.push(h, payload.subarray(off, off + n)); off += n;
    } while (off < payload.length);
    this.send(Buffer.concat(out));
  }
  async handle(type, payload) {
    if (type === 0x12) return this.preLogin(payload);
    if (type === 0x10) return this.login(payload);
    if (type === 0x06) return this.reply([done(0xfd, 0x20, 0)]);
    const r = new Reader(payload); r.pos = r.u32(); // ALL_HEADERS
    if (type === 0x01) return this.batch(r.text((payload.length - r.pos) / 2));
    if (type === 0x03) return this.rpc(r);
    throw new Error(`TDS message type ${type} is not supported by the stand-in`);
  }
  preLogin(payload) {
    let encryption = 0;
    for (let i = 0; payload[i] !== 0xff; i += 5) {
      if (payload[i] === 1) encryption = payload[payload.readUInt16BE(i + 1)];
    }
    const encrypt = encryption === 1 || encryption === 3;
    const data = Buffer.from([13, 0, 0x0f, 0xa1, 0, 0, encrypt ? 1 : 2, 0, 0]);
    const head = Buffer.from([0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xff]);
    this.reply([head, data]);
    if (encrypt) this.startTls();
  }
  // During the handshake TLS records travel inside TDS pre-login packets; afterwards the TLS
  // stream runs on the socket itself and carries the TDS packets.
  startTls() {
    const socket = this.socket; let inHandshake = true; let buf = Buffer.alloc(0);
    socket.removeAllListeners('data');
    const carrier = new Duplex({
      read() {},
      write(chunk, enc, cb) {
        if (inHandshake) {
          const h = Buffer.from([0x12, 1, 0, 0, 0, 0, 0, 0]); h.writeUInt16BE(chunk.length + 8, 2);
          socket.write(Buffer.concat([h, chunk]), cb);
        } else socket.write(chunk, cb);
      },
    });
    socket.on('data', (d) => {
      if (!inHandshake) return carrier.push(d);
      buf = Buffer.concat([buf, d]);
      while (inHandshake && buf.length >= 8) {
        if (buf[0] !== 0x12) { inHandshake = false; break; }
        const len = buf.readUInt16BE(2); if (buf.length < len) return;
        carrier.push(buf.subarray(8, len)); buf = buf.subarray(len);
      }
      if (!inHandshake && buf.length) { carrier.push(buf); buf = Buffer.alloc(0); }
    });
    secureContext = secureContext || tls.createSecureContext({
      key: fs.readFileSync(certDir + '/update.example.key'), cert: fs.readFileSync(certDir + '/update.example.crt'),
      minVersion: 'TLSv1.2', maxVersion: 'TLSv1.2' });
    const secure = new tls.TLSSocket(carrier, { isServer: true, secureContext });
    secure.on('data', (d) => this.received(d));
    secure.on('error', () => socket.destroy());
    this.send = (b) => secure.write(b);
  }
  async login(payload) {
    this.packetSize = Math.max(512, Math.min(32767, payload.readUInt32LE(8)));
    const at = (offset) => payload.subarray(payload.readUInt16LE(offset), payload.readUInt16LE(offset) + payload.readUInt16LE(offset + 2) * 2).toString('utf16le');
    const database = at(68) || 'master';
    await this.use(database);
    const version = Buffer.from([0x74, 0, 0, 4]);
    this.reply([
      envChange(1, database, 'master'),
      withLength(0xe3, Buffer.concat([Buffer.from([7, 5]), collation, Buffer.from([0])])),
      envChange(4, String(this.packetSize), String(this.packetSize)),
      withLength(0xad, Buffer.concat([Buffer.from([1]), version, bvar('Microsoft SQL Server'), Buffer.from([13, 0, 0x0f, 0xa1])])),
      done(0xfd, 0, 0),
    ]);
  }
  async use(database) {
    const db = new pg.Client({ ...postgres, database: databaseOf(database) });
    await db.connect();
    db.on('error', () => {});
    if (this.db) await this.db.end().catch(() => {});
    this.db = db;
  }
  async batch(text) {
    if (/^\s*(use|backup|restore|alter\s+database)\b/im.test(text)) return this.statements(text);
    const sql = translate(text).trim();
    if (!sql.replace(/;/g, '').trim()) return this.reply([done(0xfd, 0, 0)]);
    try {
      const results = [].concat(await this.db.query({ text: sql, rowMode: 'array' }));
      this.reply(results.map((res, i) => this.tokensOf(res, 0xfd, i < results.length - 1)));
    } catch (e) {
      this.reply([errorToken(e.message), done(0xfd, 2, 0)]);
    }
  }
  // A batch with statements that the stand-in carries out itself, one statement after the other:
  // USE, ALTER DATABASE … SET (accepted), BACKUP DATABASE / LOG … TO DISK (pg_dump of the
  // database into that file), RESTORE DATABASE … FROM DISK (pg_restore of that file into the
  // database, replacing its objects); the other statements go to PostgreSQL.
  async statements(text) {
    const tokens = [];
    try {
      for (const part of (text.match(/(?:'(?:[^']|'')*'|[^';])+/g) || []).map((p) => p.trim()).filter(Boolean)) {
        let m;
        if ((m = /^use\s+(\[(?:[^\]]|\]\])+\]|\S+)$/i.exec(part))) await this.use(unbracket(m[1]));
        else if ((m = /^(backup|restore)\s+(?:database|log)\s+(\[(?:[^\]]|\]\])+\]|\S+)\s+(?:to|from)\s+disk\s*=\s*N?'((?:[^']|'')*)'/i.exec(part))) {
          const database = databaseOf(unbracket(m[2])); const file = m[3].replace(/''/g, "'").replace(/\\/g, '/');
          if (m[1].toLowerCase() === 'backup') await run('pg_dump', ['--format=custom', '--file=' + file, '--dbname=' + database]);
          else await run('pg_restore', ['--clean', '--if-exists', '--dbname=' + database, file]);
        } else if (!/^alter\s+database\b/i.test(part)) {
          const results = [].concat(await this.db.query({ text: translate(part), rowMode: 'array' }));
          tokens.push(...results.map((res) => this.tokensOf(res, 0xfd, true)));
          continue;
        }
        tokens.push(done(0xfd, 1, 0));
      }
      this.reply([...tokens, done(0xfd, 0, 0)]);
    } catch (e) {
      this.reply([...tokens, errorToken(e.message), done(0xfd, 2, 0)]);
    }
  }
  tokensOf(res, token, more) {
    const status = (more ? 1 : 0) | 0x10;
    if (!res.fields || !res.fields.length || (res.fields.length === 1 && res.fields[0].dataTypeID === 2278)) {
      return done(token, status, res.command === 'SELECT' ? 0 : res.rowCount);
    }
    return Buffer.concat([resultSet(columnsOf(res.fields, res.rows), res.rows), done(token, status, res.rows.length)]);
  }
  async rpc(r) {
    const nameLength = r.u16();
    const proc = nameLength === 0xffff ? { 10: 'sp_executesql' }[r.u16()] || '' : r.text(nameLength);
    r.u16();
    const params = [];
    while (r.more()) {
      const name = r.text(r.u8()); const status = r.u8();
      params.push({ name: name.replace(/^@/, ''), isDefault: (status & 2) !== 0, value: readParameterValue(r) });
    }
    let sql; let values;
    if (/sp_procedure_params_100_managed$/i.test(lastPart(proc))) return this.procedureParameters(params);
    if (/^sp_executesql$/i.test(lastPart(proc))) {
      const rest = params.slice(2);
      sql = translate(params[0].value, rest.map((p) => p.name.toLowerCase()));
      values = rest.map((p) => p.value);
    } else {
      const given = params.filter((p) => !p.isDefault);
      sql = `select * from ${ident(lastPart(proc))}(${given.map((p, i) => `${ident(p.name)} => $${i + 1}`).join(', ')})`;
      values = given.map((p) => p.value);
    }
    try {
      const res = await this.db.query({ text: sql, values, rowMode: 'array' });
      this.reply([this.tokensOf(res, 0xff, true), Buffer.from([0x79, 0, 0, 0, 0]), done(0xfe, 0, 0)]);
    } catch (e) {
      this.reply([errorToken(e.message), done(0xfe, 2, 0)]);
    }
  }
  // The answer to DeriveParameters: @RETURN_VALUE, then each input parameter of the function.
  async procedureParameters(params) {
    const name = params.find((p) => p.name.toLowerCase() === 'procedure_name').value;
    const res = await this.db.query(
      `select p.parameter_name, p.data_type from information_schema.routines r
         left join information_schema.parameters p on p.specific_schema = r.specific_schema
           and p.specific_name = r.specific_name and p.parameter_mode in ('IN', 'INOUT')
       where lower(r.routine_name) = lower($1) and r.routine_schema = any (current_schemas(false))
       order by p.ordinal_position`, [name]);
    const types = { integer: [8, 'int'], bigint: [0, 'bigint'], smallint: [16, 'smallint'], boolean: [2, 'bit'],
      bytea: [21, 'varbinary'], numeric: [5, 'decimal'], 'double precision': [6, 'float'], real: [6, 'float'],
      date: [4, 'datetime'], 'timestamp without time zone': [4, 'datetime'], 'timestamp with time zone': [4, 'datetime'] };
    const rows = res.rows.length ? [['@RETURN_VALUE', 4, 8, 4, 10, 0, 'int']] : [];
    for (const p of res.rows.filter((x) => x.parameter_name)) {
      const [sqlType, typeName] = types[p.data_type] || [12, 'nvarchar'];
      rows.push(['@' + p.parameter_name, 1, sqlType, sqlType === 8 ? 4 : 0, sqlType === 5 ? 38 : 0, sqlType === 5 ? 10 : 0, typeName]);
    }
    const cols = [['PARAMETER_NAME', 'nvarchar'], ['PARAMETER_TYPE', 'smallint'], ['MANAGED_DATA_TYPE', 'smallint'],
      ['CHARACTER_MAXIMUM_LENGTH', 'int'], ['NUMERIC_PRECISION', 'smallint'], ['NUMERIC_SCALE', 'smallint'], ['TYPE_NAME', 'nvarchar']]
      .map(([n, kind]) => ({ name: n, kind }));
    this.reply([resultSet(cols, rows), done(0xff, 0x11, rows.length), Buffer.from([0x79, 0, 0, 0, 0]), done(0xfe, 0, 0)]);
  }
}

net.createServer((socket) => new Session(socket)).listen(port, '127.0.0.1', () => console.log(`sql server on 127.0.0.1:${port}`));
