-- Sample database for renriTix: one object of every kind the export lists.
CREATE DATABASE sample;
CREATE DATABASE remote;

\connect remote
CREATE TABLE items (id integer PRIMARY KEY, name text NOT NULL);

\connect sample
CREATE TABLE orders (id serial PRIMARY KEY, item_id integer NOT NULL, amount numeric(10,2), updated_at timestamp);
CREATE VIEW v_orders AS SELECT id, amount FROM orders;
CREATE MATERIALIZED VIEW mv_order_total AS SELECT item_id, sum(amount) AS total FROM orders GROUP BY item_id;
CREATE SEQUENCE order_seq;
CREATE FUNCTION touch_updated_at() RETURNS trigger LANGUAGE plpgsql AS $$
BEGIN
    NEW.updated_at := now();
    RETURN NEW;
END
$$;
CREATE TRIGGER trg_orders_touch BEFORE UPDATE ON orders FOR EACH ROW EXECUTE FUNCTION touch_updated_at();
-- pg_get_functiondef refuses aggregates: the export logs this one as a failing object.
CREATE AGGREGATE text_concat(text) (SFUNC = textcat, STYPE = text);

CREATE EXTENSION postgres_fdw;
CREATE SERVER remote_srv FOREIGN DATA WRAPPER postgres_fdw OPTIONS (host '127.0.0.1', port '55432', dbname 'remote');
CREATE USER MAPPING FOR CURRENT_USER SERVER remote_srv OPTIONS (user 'renritix', password 'renritix');
CREATE FOREIGN TABLE items (id integer NOT NULL, name text NOT NULL) SERVER remote_srv OPTIONS (table_name 'items');
