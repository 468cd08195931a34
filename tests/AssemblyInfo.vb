' 共有変数（Hairetsu）と作業フォルダを使うため、テストは順に実行する
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
