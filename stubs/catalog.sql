-- SQL Server stand-in (stub): the system views, functions and procedures of SQL Server that this
-- project's SQL reads, computed from PostgreSQL's own catalog. Each SQL Server database is a
-- schema of one PostgreSQL database; schema dbo holds the views of the current database
-- (current_schema()), master the server's, msdb the job and backup tables.
CREATE SCHEMA IF NOT EXISTS dbo;
CREATE SCHEMA IF NOT EXISTS master;
CREATE SCHEMA IF NOT EXISTS msdb;
CREATE EXTENSION IF NOT EXISTS citext SCHEMA dbo;

-- Creation times, recorded as objects are made.
CREATE TABLE IF NOT EXISTS dbo.object_created (
    classid oid NOT NULL, objid oid NOT NULL, crdate timestamp NOT NULL DEFAULT localtimestamp,
    PRIMARY KEY (classid, objid));
CREATE OR REPLACE FUNCTION dbo.record_created() RETURNS event_trigger LANGUAGE plpgsql SECURITY DEFINER AS $$
BEGIN
    INSERT INTO dbo.object_created (classid, objid)
    SELECT classid, objid FROM pg_event_trigger_ddl_commands() WHERE command_tag LIKE 'CREATE%'
    ON CONFLICT DO NOTHING;
END $$;
DROP EVENT TRIGGER IF EXISTS record_created;
CREATE EVENT TRIGGER record_created ON ddl_command_end EXECUTE FUNCTION dbo.record_created();
-- master and msdb are made just before the trigger, when the stand-in is first set up.
INSERT INTO dbo.object_created (classid, objid)
SELECT 'pg_namespace'::regclass, oid FROM pg_namespace WHERE nspname IN ('master', 'msdb') ON CONFLICT DO NOTHING;

-- Types, functions and operators of T-SQL.
DO $$BEGIN CREATE DOMAIN dbo.datetime AS timestamp; EXCEPTION WHEN duplicate_object THEN NULL; END$$;
CREATE OR REPLACE FUNCTION dbo.textplus(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT $1 || $2';
DROP OPERATOR IF EXISTS dbo.+ (text, text);
CREATE OPERATOR dbo.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = dbo.textplus);
CREATE OR REPLACE FUNCTION dbo.getdate() RETURNS timestamp LANGUAGE sql STABLE AS 'SELECT localtimestamp';
CREATE OR REPLACE FUNCTION dbo.isnull(anyelement, anyelement) RETURNS anyelement LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE OR REPLACE FUNCTION dbo.user_name(integer) RETURNS text LANGUAGE sql STABLE AS
    $$SELECT CASE WHEN $1 = 1 THEN 'dbo' ELSE (SELECT rolname::text FROM pg_roles WHERE oid = $1::oid) END$$;
CREATE OR REPLACE FUNCTION dbo.user_name() RETURNS text LANGUAGE sql STABLE AS 'SELECT current_user::text';

-- sysobjects: tables, views, procedures, functions, triggers, keys, checks and defaults.
CREATE OR REPLACE VIEW dbo.sysobjects AS
WITH o AS (
    SELECT c.relname::text AS name, c.oid AS id, CASE c.relkind WHEN 'v' THEN 'V' ELSE 'U' END AS xtype,
           0::oid AS parent_obj, 'pg_class'::regclass::oid AS cls
      FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
     WHERE n.nspname = current_schema() AND c.relkind IN ('r', 'p', 'v')
    UNION ALL
    SELECT p.proname::text, p.oid,
           CASE WHEN p.prokind = 'p' THEN 'P' WHEN p.proretset AND l.lanname = 'sql' THEN 'IF'
                WHEN p.proretset THEN 'TF' ELSE 'FN' END, 0::oid, 'pg_proc'::regclass::oid
      FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace JOIN pg_language l ON l.oid = p.prolang
     WHERE n.nspname = current_schema() AND p.prokind IN ('f', 'p')
       AND p.prorettype NOT IN ('trigger'::regtype, 'event_trigger'::regtype)
    UNION ALL
    SELECT t.tgname::text, t.oid, 'TR', t.tgrelid, 'pg_trigger'::regclass::oid
      FROM pg_trigger t JOIN pg_class c ON c.oid = t.tgrelid JOIN pg_namespace n ON n.oid = c.relnamespace
     WHERE n.nspname = current_schema() AND NOT t.tgisinternal
    UNION ALL
    SELECT k.conname::text, k.oid, CASE k.contype WHEN 'p' THEN 'PK' WHEN 'f' THEN 'F' WHEN 'c' THEN 'C' ELSE 'UQ' END,
           k.conrelid, 'pg_constraint'::regclass::oid
      FROM pg_constraint k JOIN pg_namespace n ON n.oid = k.connamespace
     WHERE n.nspname = current_schema() AND k.contype IN ('p', 'f', 'c', 'u')
    UNION ALL
    SELECT ('DF_' || c.relname || '_' || a.attname)::text, d.oid, 'D', d.adrelid, 'pg_attrdef'::regclass::oid
      FROM pg_attrdef d JOIN pg_class c ON c.oid = d.adrelid JOIN pg_namespace n ON n.oid = c.relnamespace
      JOIN pg_attribute a ON a.attrelid = d.adrelid AND a.attnum = d.adnum
     WHERE n.nspname = current_schema())
SELECT o.name::dbo.citext AS name, o.id::integer AS id, o.xtype::dbo.citext AS xtype, 1 AS uid, 1 AS status,
       coalesce(own.crdate, parent.crdate) AS crdate, o.parent_obj::integer AS parent_obj, o.xtype::dbo.citext AS type
  FROM o
  LEFT JOIN dbo.object_created own ON own.classid = o.cls AND own.objid = o.id
  LEFT JOIN dbo.object_created parent ON parent.classid = 'pg_class'::regclass AND parent.objid = o.parent_obj;

-- syscomments: the text of views, procedures, functions and triggers.
CREATE OR REPLACE VIEW dbo.syscomments AS
SELECT s.id, 1::smallint AS colid, 0 AS encrypted,
       CASE WHEN s.xtype = 'V' THEN 'CREATE VIEW ' || s.name || ' AS' || pg_get_viewdef(s.id::oid)
            WHEN s.xtype = 'TR' THEN pg_get_triggerdef(s.id::oid)
            WHEN s.xtype = 'D' THEN (SELECT pg_get_expr(d.adbin, d.adrelid) FROM pg_attrdef d WHERE d.oid = s.id::oid)
            ELSE pg_get_functiondef(s.id::oid) END AS text
  FROM dbo.sysobjects s WHERE s.xtype IN ('V', 'P', 'FN', 'IF', 'TF', 'TR', 'D');

CREATE OR REPLACE FUNCTION dbo.object_id(text) RETURNS integer LANGUAGE sql STABLE AS
    $$SELECT id FROM dbo.sysobjects WHERE name = split_part($1, '.', array_length(string_to_array($1, '.'), 1))::dbo.citext LIMIT 1$$;
CREATE OR REPLACE FUNCTION dbo.object_name(integer) RETURNS text LANGUAGE sql STABLE AS
    'SELECT name::text FROM dbo.sysobjects WHERE id = $1';

-- syscolumns: the columns of tables and views, and the parameters of procedures and functions.
CREATE OR REPLACE VIEW dbo.syscolumns AS
SELECT a.attrelid::integer AS id, a.attname::dbo.citext AS name, a.attnum::integer AS colid,
       a.atttypid::integer AS xtype, a.atttypid::integer AS xusertype,
       coalesce(information_schema._pg_char_max_length(a.atttypid, a.atttypmod), a.attlen)::integer AS length,
       information_schema._pg_numeric_precision(a.atttypid, a.atttypmod) AS prec,
       information_schema._pg_numeric_scale(a.atttypid, a.atttypmod) AS scale,
       (NOT a.attnotnull)::integer AS isnullable, coalesce(d.oid, 0)::integer AS cdefault, 0 AS domain, 0 AS isoutparam
  FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace
  LEFT JOIN pg_attrdef d ON d.adrelid = a.attrelid AND d.adnum = a.attnum
 WHERE n.nspname = current_schema() AND c.relkind IN ('r', 'p', 'v') AND a.attnum > 0 AND NOT a.attisdropped
UNION ALL
SELECT p.oid::integer, ('@' || coalesce(p.proargnames[k.n], 'p' || k.n))::dbo.citext, k.n::integer,
       k.t::integer, k.t::integer, t.typlen::integer,
       information_schema._pg_numeric_precision(k.t, -1), information_schema._pg_numeric_scale(k.t, -1),
       1, 0, 0, (coalesce(p.proargmodes[k.n], 'i') IN ('o', 'b'))::integer
  FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace
  CROSS JOIN LATERAL unnest(coalesce(p.proallargtypes, p.proargtypes::oid[])) WITH ORDINALITY AS k(t, n)
  JOIN pg_type t ON t.oid = k.t
 WHERE n.nspname = current_schema() AND p.prokind IN ('f', 'p');

CREATE OR REPLACE VIEW dbo.systypes AS
SELECT format_type(t.oid, NULL)::dbo.citext AS name, t.oid::integer AS xtype, t.oid::integer AS xusertype, t.typlen::integer AS length
  FROM pg_type t WHERE t.typisdefined;

-- Exact row count of a table.
CREATE OR REPLACE FUNCTION dbo.row_count(oid) RETURNS bigint LANGUAGE plpgsql STABLE AS $$
DECLARE n bigint;
BEGIN
    EXECUTE format('SELECT count(*) FROM %s', $1::regclass) INTO n;
    RETURN n;
END $$;

-- sysindexes: indid 0 is the table itself (rows and pages of the table with its indexes),
-- 2 and up its indexes. Sizes in 8 KB pages.
CREATE OR REPLACE VIEW dbo.sysindexes AS
WITH t AS (
    SELECT c.oid, c.relname, dbo.row_count(c.oid) AS rows
      FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
     WHERE n.nspname = current_schema() AND c.relkind IN ('r', 'p'))
SELECT t.oid::integer AS id, 0 AS indid, t.relname::dbo.citext AS name, t.rows,
       (pg_total_relation_size(t.oid) / 8192)::integer AS reserved, (pg_total_relation_size(t.oid) / 8192)::integer AS used,
       (pg_relation_size(t.oid) / 8192)::integer AS dpages
  FROM t
UNION ALL
SELECT x.indrelid::integer, (1 + row_number() OVER (PARTITION BY x.indrelid ORDER BY x.indexrelid))::integer,
       i.relname::dbo.citext, t.rows,
       (pg_relation_size(i.oid) / 8192)::integer, (pg_relation_size(i.oid) / 8192)::integer, (pg_relation_size(i.oid) / 8192)::integer
  FROM pg_index x JOIN pg_class i ON i.oid = x.indexrelid JOIN t ON t.oid = x.indrelid;

CREATE OR REPLACE VIEW dbo.sysforeignkeys AS
SELECT k.oid::integer AS constid, k.conrelid::integer AS fkeyid, k.confrelid::integer AS rkeyid,
       k.conkey[i]::integer AS fkey, k.confkey[i]::integer AS rkey, i::integer AS keyno
  FROM pg_constraint k JOIN pg_namespace n ON n.oid = k.connamespace
  CROSS JOIN LATERAL generate_subscripts(k.conkey, 1) AS i
 WHERE n.nspname = current_schema() AND k.contype = 'f';

-- sysdepends: views on what their rules read, routines on what their bodies use, triggers on
-- their tables.
CREATE OR REPLACE VIEW dbo.sysdepends AS
SELECT DISTINCT r.ev_class::integer AS id, d.refobjid::integer AS depid
  FROM pg_depend d JOIN pg_rewrite r ON r.oid = d.objid
 WHERE d.classid = 'pg_rewrite'::regclass AND d.refclassid = 'pg_class'::regclass AND d.refobjid <> r.ev_class
UNION
SELECT d.objid::integer, d.refobjid::integer FROM pg_depend d
 WHERE d.classid = 'pg_proc'::regclass AND d.refclassid IN ('pg_class'::regclass, 'pg_proc'::regclass)
UNION
SELECT t.oid::integer, t.tgrelid::integer FROM pg_trigger t WHERE NOT t.tgisinternal;

-- sysusers: the roles that may use the current database.
CREATE OR REPLACE VIEW dbo.sysusers AS
SELECT r.oid::integer AS uid, r.rolname::dbo.citext AS name, r.rolcanlogin::integer AS islogin,
       (NOT r.rolcanlogin)::integer AS issqlrole, 1 AS hasdbaccess, r.rolsuper::integer AS isadmin
  FROM pg_roles r
 WHERE r.rolname NOT LIKE 'pg\_%' AND has_schema_privilege(r.oid, current_schema(), 'USAGE');

-- sysprotects: the permissions granted on the database's tables, views and routines.
CREATE OR REPLACE VIEW dbo.sysprotects AS
WITH acl AS (
    SELECT c.oid, (aclexplode(c.relacl)).* FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace
     WHERE n.nspname = current_schema() AND c.relkind IN ('r', 'p', 'v')
    UNION ALL
    SELECT p.oid, (aclexplode(p.proacl)).* FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace
     WHERE n.nspname = current_schema())
SELECT acl.oid::integer AS id, acl.grantee::integer AS uid,
       CASE acl.privilege_type WHEN 'SELECT' THEN 193 WHEN 'INSERT' THEN 195 WHEN 'DELETE' THEN 196
            WHEN 'UPDATE' THEN 197 WHEN 'REFERENCES' THEN 26 WHEN 'EXECUTE' THEN 224 ELSE 0 END AS action,
       CASE WHEN acl.is_grantable THEN 204 ELSE 205 END AS protecttype, acl.grantor::integer AS grantor
  FROM acl WHERE acl.grantee <> acl.grantor;

CREATE OR REPLACE FUNCTION dbo.user_id(text) RETURNS integer LANGUAGE sql STABLE AS
    'SELECT oid::integer FROM pg_roles WHERE lower(rolname) = lower($1)';
CREATE OR REPLACE FUNCTION dbo.objectproperty(integer, text) RETURNS integer LANGUAGE sql STABLE AS $$
    SELECT CASE lower($2) WHEN 'execisinserttrigger' THEN (t.tgtype & 4 <> 0)::integer
                          WHEN 'execisdeletetrigger' THEN (t.tgtype & 8 <> 0)::integer
                          WHEN 'execisupdatetrigger' THEN (t.tgtype & 16 <> 0)::integer END
      FROM pg_trigger t WHERE t.oid = $1::oid$$;
CREATE OR REPLACE FUNCTION dbo.stats_date(integer, integer) RETURNS timestamp LANGUAGE sql STABLE AS
    'SELECT greatest(last_analyze, last_autoanalyze)::timestamp FROM pg_stat_all_tables WHERE relid = $1::oid';

-- sp_helpindex: a table's indexes with their kind and keys.
CREATE OR REPLACE FUNCTION dbo.sp_helpindex(text)
RETURNS TABLE (index_name text, index_description text, index_keys text) LANGUAGE sql STABLE AS $$
    SELECT i.relname::text,
           CASE WHEN x.indisclustered THEN 'clustered' ELSE 'nonclustered' END
           || CASE WHEN x.indisunique THEN ', unique' ELSE '' END
           || CASE WHEN x.indisprimary THEN ', primary key' ELSE '' END || ' located on PRIMARY',
           (SELECT string_agg(a.attname::text, ', ' ORDER BY k.n)
              FROM unnest(x.indkey::int2[]) WITH ORDINALITY AS k(attnum, n)
              JOIN pg_attribute a ON a.attrelid = x.indrelid AND a.attnum = k.attnum)
      FROM pg_index x JOIN pg_class i ON i.oid = x.indexrelid
     WHERE x.indrelid = dbo.object_id($1)::oid
     ORDER BY 1$$;

-- master: the databases and the server's attributes.
CREATE OR REPLACE VIEW master.sysdatabases AS
SELECT n.nspname::dbo.citext AS name, n.oid::integer AS dbid, 539 AS version, 80 AS cmptlevel, 0 AS status,
       pg_get_userbyid(n.nspowner)::text AS owner, r.crdate
  FROM pg_namespace n
  LEFT JOIN dbo.object_created r ON r.classid = 'pg_namespace'::regclass AND r.objid = n.oid
 WHERE n.nspname NOT LIKE 'pg\_%' AND n.nspname NOT IN ('information_schema', 'public', 'dbo');

CREATE OR REPLACE VIEW master.spt_server_info AS
SELECT * FROM (VALUES
    (1, 'DBMS_NAME'::text, 'PostgreSQL'::text),
    (2, 'DBMS_VER', version()),
    (12, 'MAX_OWNER_NAME_LENGTH', current_setting('max_identifier_length')),
    (18, 'COLLATION_SEQ', (SELECT datcollate::text FROM pg_database WHERE datname = current_database())),
    (500, 'SYS_SPROC_VERSION', '8.00.' || current_setting('server_version_num'))
) AS v(attribute_id, attribute_name, attribute_value);

-- DBCC SQLPERF(LOGSPACE): the write-ahead log, which every database shares.
CREATE OR REPLACE FUNCTION dbo.dbcc_sqlperf(text)
RETURNS TABLE ("Database Name" text, "Log Size (MB)" double precision, "Log Space Used (%)" double precision, "Status" integer)
LANGUAGE sql STABLE SECURITY DEFINER AS $$
    SELECT d.name::text, w.mb, w.used, 0
      FROM master.sysdatabases d,
           (SELECT sum(size) / 1048576.0 AS mb,
                   100.0 * pg_wal_lsn_diff(pg_current_wal_lsn(), (pg_control_checkpoint()).redo_lsn) / nullif(sum(size), 0) AS used
              FROM pg_ls_waldir()) w
     WHERE upper($1) = 'LOGSPACE'
     ORDER BY d.name$$;

-- Date functions of T-SQL; the translation quotes the date part.
CREATE OR REPLACE FUNCTION dbo.datepart_interval(text) RETURNS interval LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE lower($1) WHEN 'yy' THEN interval '1 year' WHEN 'yyyy' THEN interval '1 year' WHEN 'year' THEN interval '1 year'
        WHEN 'mm' THEN interval '1 month' WHEN 'm' THEN interval '1 month' WHEN 'month' THEN interval '1 month'
        WHEN 'wk' THEN interval '1 week' WHEN 'ww' THEN interval '1 week' WHEN 'week' THEN interval '1 week'
        WHEN 'dd' THEN interval '1 day' WHEN 'd' THEN interval '1 day' WHEN 'day' THEN interval '1 day'
        WHEN 'hh' THEN interval '1 hour' WHEN 'hour' THEN interval '1 hour'
        WHEN 'mi' THEN interval '1 minute' WHEN 'n' THEN interval '1 minute' WHEN 'minute' THEN interval '1 minute'
        WHEN 'ss' THEN interval '1 second' WHEN 's' THEN interval '1 second' WHEN 'second' THEN interval '1 second' END$$;
CREATE OR REPLACE FUNCTION dbo.dateadd(text, integer, timestamp) RETURNS timestamp LANGUAGE sql IMMUTABLE AS
    'SELECT $3 + $2 * dbo.datepart_interval($1)';
-- The number of date part boundaries crossed between two times, as T-SQL counts them.
CREATE OR REPLACE FUNCTION dbo.datediff(text, timestamp, timestamp) RETURNS integer LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN dbo.datepart_interval($1) = interval '1 year' THEN extract(year FROM $3) - extract(year FROM $2)
                WHEN dbo.datepart_interval($1) = interval '1 month' THEN
                     (extract(year FROM $3) - extract(year FROM $2)) * 12 + extract(month FROM $3) - extract(month FROM $2)
                WHEN dbo.datepart_interval($1) = interval '1 week' THEN (date_trunc('week', $3)::date - date_trunc('week', $2)::date) / 7
                WHEN dbo.datepart_interval($1) = interval '1 day' THEN $3::date - $2::date
                ELSE extract(epoch FROM date_trunc(CASE WHEN dbo.datepart_interval($1) = interval '1 hour' THEN 'hour'
                                                        WHEN dbo.datepart_interval($1) = interval '1 minute' THEN 'minute' ELSE 'second' END, $3)
                                      - date_trunc(CASE WHEN dbo.datepart_interval($1) = interval '1 hour' THEN 'hour'
                                                        WHEN dbo.datepart_interval($1) = interval '1 minute' THEN 'minute' ELSE 'second' END, $2))
                     / extract(epoch FROM dbo.datepart_interval($1)) END::integer$$;
CREATE OR REPLACE FUNCTION dbo.db_name(integer) RETURNS text LANGUAGE sql STABLE AS
    'SELECT nspname::text FROM pg_namespace WHERE oid = $1::oid';
CREATE OR REPLACE FUNCTION dbo.db_name() RETURNS text LANGUAGE sql STABLE AS 'SELECT current_schema()::text';

-- master: the connections (the stand-in records each client's database, host and program),
-- their locks and their last statement.
CREATE TABLE IF NOT EXISTS master.client_info (pid integer PRIMARY KEY, dbname text, hostname text, program_name text);
GRANT INSERT, UPDATE, SELECT ON master.client_info TO PUBLIC;
CREATE OR REPLACE VIEW master.sysprocesses AS
SELECT a.pid AS spid, coalesce((SELECT oid FROM pg_namespace WHERE nspname = c.dbname), 0)::integer AS dbid,
       a.usename::text AS loginame, coalesce(c.hostname, host(a.client_addr)) AS hostname,
       coalesce(c.program_name, a.application_name) AS program_name, coalesce(a.state, '') AS status,
       a.backend_start::timestamp AS login_time, coalesce(a.query_start, a.backend_start)::timestamp AS last_batch,
       a.wait_event AS lastwaittype, NULL::integer AS cpu, NULL::bigint AS physical_io, NULL::integer AS memusage,
       a.pid AS sql_handle
  FROM pg_stat_activity a LEFT JOIN master.client_info c ON c.pid = a.pid
 WHERE a.backend_type = 'client backend';
CREATE OR REPLACE VIEW master.syslockinfo AS
SELECT l.pid AS req_spid, l.locktype AS rsc_type, l.relation::integer AS rsc_objid, l.mode AS req_mode, l.granted::integer AS req_status
  FROM pg_locks l WHERE l.pid IS NOT NULL;
CREATE OR REPLACE FUNCTION dbo.fn_get_sql(integer)
RETURNS TABLE (dbid integer, objectid integer, number integer, encrypted integer, text text) LANGUAGE sql STABLE AS
    'SELECT 0, 0, 0, 0, query FROM pg_stat_activity WHERE pid = $1';

-- master: the server's settings, version and attributes.
CREATE OR REPLACE VIEW master.sysconfigures AS
SELECT (row_number() OVER (ORDER BY s.name))::integer AS config, s.setting AS value, s.name AS comment,
       CASE WHEN s.context IN ('user', 'superuser') THEN 1 ELSE 0 END AS status, s.boot_val AS suggested, s.unit
  FROM pg_settings s;
CREATE OR REPLACE FUNCTION master.sp_configure()
RETURNS TABLE (name text, minimum text, maximum text, config_value text, run_value text) LANGUAGE sql STABLE AS
    'SELECT s.name, s.min_val, s.max_val, s.reset_val, s.setting FROM pg_settings s ORDER BY s.name';
CREATE OR REPLACE FUNCTION master.xp_msver()
RETURNS TABLE ("Index" integer, "Name" text, "Internal_Value" integer, "Character_Value" text) LANGUAGE sql STABLE AS $$
    SELECT * FROM (VALUES
        (1, 'ProductName', NULL::integer, 'PostgreSQL'),
        (2, 'ProductVersion', current_setting('server_version_num')::integer, current_setting('server_version')),
        (3, 'Language', NULL, current_setting('lc_messages')),
        (4, 'Platform', NULL, version()),
        (5, 'ServerEncoding', NULL, current_setting('server_encoding')),
        (6, 'MaxConnections', current_setting('max_connections')::integer, current_setting('max_connections')),
        (7, 'SharedBuffers', NULL, current_setting('shared_buffers'))) AS v$$;
CREATE OR REPLACE FUNCTION master.sp_server_info()
RETURNS TABLE (attribute_id integer, attribute_name text, attribute_value text) LANGUAGE sql STABLE AS
    'SELECT * FROM master.spt_server_info ORDER BY 1';

-- master: each database's files, in 8 KB pages: its relations (file 1) and the shared log (file 2).
CREATE OR REPLACE VIEW master.sysaltfiles AS
SELECT d.dbid, 1 AS fileid, (d.name::text || '_data') AS name,
       (coalesce((SELECT sum(pg_total_relation_size(c.oid)) FROM pg_class c
                   WHERE c.relnamespace = d.dbid::oid AND c.relkind IN ('r', 'p', 'm')), 0) / 8192)::integer AS size
  FROM master.sysdatabases d
UNION ALL
SELECT d.dbid, 2, (d.name::text || '_log'), ((SELECT sum(size) FROM pg_ls_waldir()) / 8192)::integer
  FROM master.sysdatabases d;

-- I/O of each database's tables: blocks read from disk and rows written.
CREATE OR REPLACE FUNCTION dbo.fn_virtualfilestats(integer, integer)
RETURNS TABLE (dbid integer, fileid integer, numberreads bigint, numberwrites bigint, bytesread bigint, byteswritten bigint)
LANGUAGE sql STABLE AS $$
    SELECT n.oid::integer, 1,
           coalesce(sum(io.heap_blks_read + coalesce(io.idx_blks_read, 0) + coalesce(io.toast_blks_read, 0)), 0)::bigint,
           coalesce(sum(st.n_tup_ins + st.n_tup_upd + st.n_tup_del), 0)::bigint,
           coalesce(sum(io.heap_blks_read + coalesce(io.idx_blks_read, 0) + coalesce(io.toast_blks_read, 0)), 0)::bigint * 8192,
           NULL::bigint
      FROM pg_namespace n
      JOIN master.sysdatabases d ON d.dbid = n.oid::integer
      LEFT JOIN pg_statio_all_tables io ON io.schemaname = n.nspname
      LEFT JOIN pg_stat_all_tables st ON st.relid = io.relid
     WHERE $1 IN (-1, n.oid::integer) AND $2 IN (-1, 1)
     GROUP BY n.oid$$;

-- The buffer cache: one entry per relation with pages in it.
CREATE EXTENSION IF NOT EXISTS pg_buffercache SCHEMA dbo;
CREATE OR REPLACE VIEW master.syscacheobjects AS
SELECT 'Data Pages'::text AS cacheobjtype, CASE c.relkind WHEN 'i' THEN 'Index' ELSE 'Table' END AS objtype,
       c.oid::integer AS objid, c.relnamespace::integer AS dbid, sum(b.usagecount)::integer AS usecounts,
       count(*)::integer AS pagesused, c.relname::text AS sql
  FROM dbo.pg_buffercache b JOIN pg_class c ON c.relfilenode = b.relfilenode
  JOIN master.sysdatabases d ON d.dbid = c.relnamespace::integer
 WHERE b.reldatabase = (SELECT oid FROM pg_database WHERE datname = current_database())
 GROUP BY c.oid, c.relkind, c.relnamespace, c.relname;

CREATE OR REPLACE FUNCTION dbo.databasepropertyex(text, text) RETURNS text LANGUAGE sql STABLE AS $$
    SELECT CASE lower($2) WHEN 'status' THEN 'ONLINE'
        WHEN 'recovery' THEN CASE WHEN current_setting('archive_mode') = 'off' THEN 'SIMPLE' ELSE 'FULL' END
        WHEN 'updateability' THEN CASE WHEN current_setting('default_transaction_read_only') = 'on' THEN 'READ_ONLY' ELSE 'READ_WRITE' END
        WHEN 'useraccess' THEN 'MULTI_USER'
        WHEN 'collation' THEN (SELECT datcollate::text FROM pg_database WHERE datname = current_database()) END
     WHERE EXISTS (SELECT 1 FROM master.sysdatabases WHERE name = $1::dbo.citext)$$;

-- msdb: jobs, their schedules and history, and backups, as plain tables.
CREATE TABLE IF NOT EXISTS msdb.sysjobs (job_id serial PRIMARY KEY, name text NOT NULL, enabled integer NOT NULL DEFAULT 1,
    description text, date_created timestamp NOT NULL DEFAULT localtimestamp);
CREATE TABLE IF NOT EXISTS msdb.sysjobschedules (schedule_id serial PRIMARY KEY, job_id integer REFERENCES msdb.sysjobs,
    name text, enabled integer NOT NULL DEFAULT 1, freq_type integer, next_run_date integer, next_run_time integer);
CREATE TABLE IF NOT EXISTS msdb.sysjobhistory (instance_id serial PRIMARY KEY, job_id integer REFERENCES msdb.sysjobs,
    step_id integer, step_name text, run_status integer, run_date integer, run_time integer, run_duration integer, message text);
CREATE TABLE IF NOT EXISTS msdb.backupset (backup_set_id serial PRIMARY KEY, database_name text, type char(1),
    backup_start_date timestamp, backup_finish_date timestamp, backup_size numeric, user_name text);

GRANT USAGE ON SCHEMA dbo, master, msdb TO PUBLIC;
GRANT SELECT ON ALL TABLES IN SCHEMA dbo, master, msdb TO PUBLIC;
