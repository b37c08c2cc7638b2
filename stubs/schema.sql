-- 代替品 (Jet の代わりの SQLite 用): マネージャのMDBのうち、このツールが読む・削除するテーブルと列。
-- sqlite3 tv.mdb < stubs/schema.sql で空のMDBを作る。
CREATE TABLE event (service_id INTEGER, event_id INTEGER, transport_stream INTEGER, original_network_id INTEGER, event_etime DATETIME);
CREATE TABLE audio_component_desc (service_id INTEGER, event_id INTEGER);
CREATE TABLE component_desc (service_id INTEGER, event_id INTEGER);
CREATE TABLE content_desc (service_id INTEGER, event_id INTEGER);
CREATE TABLE copycontrol_desc (service_id INTEGER, event_id INTEGER);
CREATE TABLE copycontrol_desc_component (service_id INTEGER, event_id INTEGER);
CREATE TABLE datacontents_desc (service_id INTEGER, event_id INTEGER);
CREATE TABLE event_group_desc (service_id INTEGER, event_id INTEGER);
CREATE TABLE event_group_desc_event (service_id INTEGER, event_id INTEGER);
CREATE TABLE event_group_desc_eventnet (service_id INTEGER, event_id INTEGER, transort_stream_id INTEGER, original_network_id INTEGER);
CREATE TABLE expantion_desc (service_id INTEGER, event_id INTEGER);
CREATE TABLE series_desc (service_id INTEGER, event_id INTEGER);
CREATE TABLE shortevent_desc (service_id INTEGER, event_id INTEGER);
-- おまかせ録画条件
CREATE TABLE auto_record_rule (rule_id INTEGER PRIMARY KEY, keyword TEXT, service_id INTEGER, genre INTEGER, weekdays INTEGER, start_time TEXT, end_time TEXT, enabled INTEGER);
