-- Part of the System.Data.OracleClient stand-in: Oracle's nvl and one-argument to_char, which the report's SQL calls.
create or replace function nvl(anycompatible, anycompatible) returns anycompatible
    language sql immutable as 'select coalesce($1, $2)';
create or replace function to_char(anyelement) returns text
    language sql immutable as 'select $1::text';
