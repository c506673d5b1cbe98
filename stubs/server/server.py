#!/usr/bin/env python3
"""Stand-in for the servers GarteBex talks to (service.example, appserver.example,
server.example, sync-api.example, dravivex.example), answering on one HTTPS port by path.

It serves its own SQLite database, built from seed.sql: the cache's tables, each with a
lastchange_<table> column that triggers stamp with the UTC time on every insert and update,
and sync_deletions, where triggers record every delete. Files for download lie in files/.
A translation engine is not rebuilt: translate returns the text unchanged.

Usage: server.py DATABASE CERT KEY [PORT] [VERSION]
"""
import json, os, sqlite3, ssl, sys, time
from email.parser import BytesParser
from email.policy import default
from datetime import datetime, timezone
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit

HERE = os.path.dirname(os.path.abspath(__file__))
FILES = os.path.join(HERE, "files")


def now():
    return datetime.now(timezone.utc).strftime("%Y-%m-%d %H:%M:%S")


def build(path):
    """Builds the database afresh from seed.sql, with the stamp and deletion triggers."""
    if os.path.exists(path):
        os.remove(path)
    db = sqlite3.connect(path)
    with open(os.path.join(HERE, "seed.sql"), encoding="utf-8") as f:
        schema, data = f.read().split("-- DATA")
    db.executescript(schema)
    for table in tables(db):
        cols = [r[1] for r in db.execute(f"PRAGMA table_info({table})")]
        keys = [r[1] for r in sorted(db.execute(f"PRAGMA table_info({table})"), key=lambda r: r[5]) if r[5]]
        where = " AND ".join(f"{k} = NEW.{k}" for k in keys)
        stamp = f"UPDATE {table} SET lastchange_{table} = datetime('now') WHERE {where};"
        pk = f"OLD.{keys[0]}" if len(keys) == 1 else "json_object(" + ", ".join(f"'{k}', OLD.{k}" for k in keys) + ")"
        assert f"lastchange_{table}" in cols, table
        db.executescript(f"""
            CREATE TRIGGER {table}_ins AFTER INSERT ON {table} BEGIN {stamp} END;
            CREATE TRIGGER {table}_upd AFTER UPDATE ON {table} BEGIN {stamp} END;
            CREATE TRIGGER {table}_del AFTER DELETE ON {table} BEGIN
              INSERT INTO sync_deletions (table_name, pk_column, pk_value, deleted_at, deleted_by)
              VALUES ('{table}', '{",".join(keys)}', {pk}, datetime('now'), 'server');
            END;""")
    db.executescript(data)
    db.commit()
    db.close()


def tables(db):
    return [r[0] for r in db.execute(
        "SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%' "
        "AND name NOT IN ('sync_deletions', 'posted') ORDER BY name")]


class Handler(BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def log_message(self, fmt, *args):
        sys.stderr.write("%s %s\n" % (self.headers.get("Host"), fmt % args))

    def send(self, code, body, ctype="application/json"):
        if not isinstance(body, bytes):
            body = json.dumps(body).encode()
        self.send_response(code)
        self.send_header("Content-Type", ctype)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def params(self):
        url = urlsplit(self.path)
        query = {k: v[-1] for k, v in parse_qs(url.query, keep_blank_values=True).items()}
        form = {}
        length = int(self.headers.get("Content-Length") or 0)
        body = self.rfile.read(length) if length and self.command == "POST" else b""
        ctype = self.headers.get("Content-Type", "")
        if ctype.startswith("multipart/form-data"):
            message = BytesParser(policy=default).parsebytes(b"Content-Type: " + ctype.encode() + b"\r\n\r\n" + body)
            for part in message.iter_parts():
                form[part.get_param("name", header="content-disposition")] = \
                    part.get_filename() or part.get_payload(decode=True).decode("utf-8")
        elif body:
            form = {k: v[-1] for k, v in parse_qs(body.decode("utf-8"), keep_blank_values=True).items()}
        return url.path, query, form

    def do_GET(self):
        self.handle_any()

    def do_POST(self):
        self.handle_any()

    def handle_any(self):
        host = (self.headers.get("Host") or "").split(":")[0]
        path, query, form = self.params()
        db = sqlite3.connect(self.server.database, timeout=30)
        db.row_factory = sqlite3.Row
        try:
            key = form.get("key", query.get("key", ""))
            licence = db.execute("SELECT * FROM licens WHERE serialnumber = ?", (key,)).fetchone()
            if host == "dravivex.example":
                return self.setup_file(path)
            if path == "/download.php":
                return self.download(licence, form)
            api = query.get("api", "")
            if api == "ping":
                return self.send(200, {"pong": now()})
            if licence is None:
                return self.send(200, {"errors": ["unknown key"]})
            handler = getattr(self, "api_" + api, None)
            if handler is None:
                return self.send(200, {"errors": ["unknown api " + api]})
            self.send(200, handler(db, licence, query, form))
            db.commit()
        finally:
            db.close()

    # --- service.example ---
    def download(self, licence, form):
        name = os.path.basename(form.get("dateiname", ""))
        path = os.path.join(FILES, name)
        if licence is None or not name or not os.path.isfile(path):
            return self.send(404, b"not found", "text/plain")
        with open(path, "rb") as f:
            self.send(200, f.read(), "application/octet-stream")

    def api_translate(self, db, licence, query, form):
        start = time.time()
        return {"translations": [{"detected_source_language": "DE", "text": form.get("text", "")}],
                "responstime": int((time.time() - start) * 1000)}

    # --- server.example ---
    def api_databaselastchanges(self, db, licence, query, form):
        result = {}
        for t in tables(db):
            col = "lastchange_" + t
            result[t] = {"table": t, "lastchange_column": col,
                         "max_lastchange": db.execute(f"SELECT MAX({col}) FROM {t}").fetchone()[0]}
        return {"lastchanges": result}

    def api_databasesync(self, db, licence, query, form):
        table = query.get("tabelle", "")
        if table not in tables(db):
            return {"errors": ["unknown table " + table]}
        where = query.get("where", "")
        if query.get("count") == "true":
            return {"count_total": db.execute(f"SELECT COUNT(*) FROM {table} {where}").fetchone()[0]}
        rows = db.execute(f"SELECT * FROM {table} {where} ORDER BY rowid LIMIT ? OFFSET ?",
                          (int(query.get("limit", 20000)), int(query.get("position", 0)))).fetchall()
        # NULL fields are left out and whole REAL numbers sent as integers, as the client's
        # record classes read them.
        return {"tabelle_" + table: [{k: int(r[k]) if isinstance(r[k], float) and r[k].is_integer() else r[k]
                                      for k in r.keys() if r[k] is not None} for r in rows]}

    # --- sync-api.example ---
    def api_syncdeletions(self, db, licence, query, form):
        rows = db.execute("SELECT * FROM sync_deletions WHERE id > ? ORDER BY id", (int(query.get("after_id", 0)),))
        entries = []
        for r in rows:
            entry = dict(r)
            if entry["pk_value"].startswith("{"):
                entry["pk_value"] = json.loads(entry["pk_value"])
            else:
                entry["pk_value"] = int(entry["pk_value"])
            entries.append(entry)
        return {"tabelle_sync_deletions": entries}

    # --- appserver.example ---
    def keep(self, db, licence, query, form):
        data = form.get("json", "")
        if query.get("urlencode") == "true":
            data = data.replace("%2b", "+")
        db.execute("INSERT INTO posted (api, serialnumber, json, zeitpunkt) VALUES (?, ?, ?, ?)",
                   (query.get("api"), licence["serialnumber"], data, now()))
        return {"zeitpunkt": now()}

    api_storebuttons = api_storezentraltexte = api_storedokumente = api_storekunden = api_storenewhinweis = keep

    def api_storehinweis(self, db, licence, query, form):
        db.execute("INSERT INTO hinweis_ok (hinweis_id, license_id, datetime) VALUES (?, ?, ?)",
                   (int(form.get("hinweis_id", 0)), licence["licens_id"], now()))
        return {"zeitpunkt": now()}

    def api_generatecache(self, db, licence, query, form):
        return {"zeitpunkt": now()}

    def api_storedirect(self, db, licence, query, form):
        results = []
        for statement in json.loads(form.get("json", "{}")).get("sql") or []:
            try:
                cur = db.execute(statement)
                results.append({"insert_id": str(cur.lastrowid or ""), "affected_rows": max(cur.rowcount, 0),
                                "sqlresult": True, "fehler": ""})
            except sqlite3.Error as e:
                results.append({"insert_id": "", "affected_rows": 0, "sqlresult": False, "fehler": str(e)})
        return {"zeitpunkt": now(), "sqlreturn": results}

    def api_getversion(self, db, licence, query, form):
        return {"version": self.server.version}

    def api_stand(self, db, licence, query, form):
        stamps = [db.execute(f"SELECT MAX(lastchange_{t}) FROM {t}").fetchone()[0] for t in tables(db)]
        return {"stand": max(s for s in stamps if s)}

    # --- dravivex.example ---
    def setup_file(self, path):
        name = os.path.basename(path)
        if self.command == "POST" and os.path.isfile(os.path.join(FILES, name)):
            with open(os.path.join(FILES, name), "rb") as f:
                return self.send(200, f.read(), "application/octet-stream")
        self.send(404, b"not found", "text/plain")


def main():
    database, cert, key = sys.argv[1:4]
    port = int(sys.argv[4]) if len(sys.argv) > 4 else 443
    build(database)
    server = ThreadingHTTPServer(("127.0.0.1", port), Handler)
    server.database = database
    server.version = sys.argv[5] if len(sys.argv) > 5 else "254"
    context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    context.load_cert_chain(cert, key)
    server.socket = context.wrap_socket(server.socket, server_side=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
